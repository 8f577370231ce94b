namespace TestLockDomeV2
{
    partial class Form1
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.GroupBox2 = new System.Windows.Forms.GroupBox();
            this.btnLockID = new System.Windows.Forms.Button();
            this.txtLockID = new System.Windows.Forms.TextBox();
            this.btnPoll = new System.Windows.Forms.Button();
            this.GroupBox1 = new System.Windows.Forms.GroupBox();
            this.btnLogin = new System.Windows.Forms.Button();
            this.btnOnline = new System.Windows.Forms.Button();
            this.btnCheckInfo = new System.Windows.Forms.Button();
            this.btnLoginOut = new System.Windows.Forms.Button();
            this.btnGetToken = new System.Windows.Forms.Button();
            this.btnCheckLock = new System.Windows.Forms.Button();
            this.rictxtLog = new System.Windows.Forms.RichTextBox();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.btnNoCheckAll = new System.Windows.Forms.Button();
            this.btnCheckAll = new System.Windows.Forms.Button();
            this.btnSQMajor = new System.Windows.Forms.Button();
            this.GroupBox2.SuspendLayout();
            this.GroupBox1.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.SuspendLayout();
            // 
            // GroupBox2
            // 
            this.GroupBox2.Controls.Add(this.btnLockID);
            this.GroupBox2.Controls.Add(this.txtLockID);
            this.GroupBox2.Controls.Add(this.btnPoll);
            this.GroupBox2.Location = new System.Drawing.Point(12, 12);
            this.GroupBox2.Name = "GroupBox2";
            this.GroupBox2.Size = new System.Drawing.Size(509, 59);
            this.GroupBox2.TabIndex = 16;
            this.GroupBox2.TabStop = false;
            this.GroupBox2.Text = "直接调用锁API接口";
            // 
            // btnLockID
            // 
            this.btnLockID.Location = new System.Drawing.Point(344, 20);
            this.btnLockID.Name = "btnLockID";
            this.btnLockID.Size = new System.Drawing.Size(75, 23);
            this.btnLockID.TabIndex = 4;
            this.btnLockID.Text = "锁ID验证";
            this.btnLockID.UseVisualStyleBackColor = true;
            this.btnLockID.Click += new System.EventHandler(this.btnLockID_Click);
            // 
            // txtLockID
            // 
            this.txtLockID.Location = new System.Drawing.Point(20, 22);
            this.txtLockID.Name = "txtLockID";
            this.txtLockID.Size = new System.Drawing.Size(318, 21);
            this.txtLockID.TabIndex = 5;
            this.txtLockID.Text = "21601,21602,21603,22311";
            // 
            // btnPoll
            // 
            this.btnPoll.Location = new System.Drawing.Point(425, 20);
            this.btnPoll.Name = "btnPoll";
            this.btnPoll.Size = new System.Drawing.Size(75, 23);
            this.btnPoll.TabIndex = 6;
            this.btnPoll.Text = "轮询检查";
            this.btnPoll.UseVisualStyleBackColor = true;
            this.btnPoll.Click += new System.EventHandler(this.btnPoll_Click);
            // 
            // GroupBox1
            // 
            this.GroupBox1.Controls.Add(this.btnSQMajor);
            this.GroupBox1.Controls.Add(this.btnLogin);
            this.GroupBox1.Controls.Add(this.btnOnline);
            this.GroupBox1.Controls.Add(this.btnCheckInfo);
            this.GroupBox1.Controls.Add(this.btnLoginOut);
            this.GroupBox1.Controls.Add(this.btnGetToken);
            this.GroupBox1.Location = new System.Drawing.Point(11, 77);
            this.GroupBox1.Name = "GroupBox1";
            this.GroupBox1.Size = new System.Drawing.Size(510, 58);
            this.GroupBox1.TabIndex = 15;
            this.GroupBox1.TabStop = false;
            this.GroupBox1.Text = "调用会员登录";
            // 
            // btnLogin
            // 
            this.btnLogin.Location = new System.Drawing.Point(21, 20);
            this.btnLogin.Name = "btnLogin";
            this.btnLogin.Size = new System.Drawing.Size(75, 23);
            this.btnLogin.TabIndex = 0;
            this.btnLogin.Text = "登录";
            this.btnLogin.UseVisualStyleBackColor = true;
            this.btnLogin.Click += new System.EventHandler(this.btnLogin_Click);
            // 
            // btnOnline
            // 
            this.btnOnline.Location = new System.Drawing.Point(345, 20);
            this.btnOnline.Name = "btnOnline";
            this.btnOnline.Size = new System.Drawing.Size(75, 23);
            this.btnOnline.TabIndex = 9;
            this.btnOnline.Text = "在线检查";
            this.btnOnline.UseVisualStyleBackColor = true;
            this.btnOnline.Click += new System.EventHandler(this.btnOnline_Click);
            // 
            // btnCheckInfo
            // 
            this.btnCheckInfo.Location = new System.Drawing.Point(264, 20);
            this.btnCheckInfo.Name = "btnCheckInfo";
            this.btnCheckInfo.Size = new System.Drawing.Size(75, 23);
            this.btnCheckInfo.TabIndex = 9;
            this.btnCheckInfo.Text = "检查信息";
            this.btnCheckInfo.UseVisualStyleBackColor = true;
            this.btnCheckInfo.Click += new System.EventHandler(this.btnCheckInfo_Click);
            // 
            // btnLoginOut
            // 
            this.btnLoginOut.Location = new System.Drawing.Point(102, 20);
            this.btnLoginOut.Name = "btnLoginOut";
            this.btnLoginOut.Size = new System.Drawing.Size(75, 23);
            this.btnLoginOut.TabIndex = 1;
            this.btnLoginOut.Text = "退出";
            this.btnLoginOut.UseVisualStyleBackColor = true;
            this.btnLoginOut.Click += new System.EventHandler(this.btnLoginOut_Click);
            // 
            // btnGetToken
            // 
            this.btnGetToken.Location = new System.Drawing.Point(183, 20);
            this.btnGetToken.Name = "btnGetToken";
            this.btnGetToken.Size = new System.Drawing.Size(75, 23);
            this.btnGetToken.TabIndex = 8;
            this.btnGetToken.Text = "获取Token";
            this.btnGetToken.UseVisualStyleBackColor = true;
            // 
            // btnCheckLock
            // 
            this.btnCheckLock.Location = new System.Drawing.Point(342, 176);
            this.btnCheckLock.Name = "btnCheckLock";
            this.btnCheckLock.Size = new System.Drawing.Size(75, 23);
            this.btnCheckLock.TabIndex = 2;
            this.btnCheckLock.Text = "验证专业";
            this.btnCheckLock.UseVisualStyleBackColor = true;
            this.btnCheckLock.Click += new System.EventHandler(this.btnCheckLock_Click);
            // 
            // rictxtLog
            // 
            this.rictxtLog.Location = new System.Drawing.Point(12, 352);
            this.rictxtLog.Name = "rictxtLog";
            this.rictxtLog.Size = new System.Drawing.Size(509, 207);
            this.rictxtLog.TabIndex = 14;
            this.rictxtLog.Text = "";
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.flowLayoutPanel1);
            this.groupBox3.Controls.Add(this.btnNoCheckAll);
            this.groupBox3.Controls.Add(this.btnCheckAll);
            this.groupBox3.Controls.Add(this.btnCheckLock);
            this.groupBox3.Location = new System.Drawing.Point(14, 141);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(507, 205);
            this.groupBox3.TabIndex = 18;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = "硬件锁、云锁专业验证";
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.Location = new System.Drawing.Point(6, 20);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Size = new System.Drawing.Size(492, 150);
            this.flowLayoutPanel1.TabIndex = 19;
            // 
            // btnNoCheckAll
            // 
            this.btnNoCheckAll.Location = new System.Drawing.Point(99, 176);
            this.btnNoCheckAll.Name = "btnNoCheckAll";
            this.btnNoCheckAll.Size = new System.Drawing.Size(75, 23);
            this.btnNoCheckAll.TabIndex = 18;
            this.btnNoCheckAll.Text = "全不选";
            this.btnNoCheckAll.UseVisualStyleBackColor = true;
            this.btnNoCheckAll.Click += new System.EventHandler(this.btnNoCheckAll_Click);
            // 
            // btnCheckAll
            // 
            this.btnCheckAll.Location = new System.Drawing.Point(18, 176);
            this.btnCheckAll.Name = "btnCheckAll";
            this.btnCheckAll.Size = new System.Drawing.Size(75, 23);
            this.btnCheckAll.TabIndex = 18;
            this.btnCheckAll.Text = "全选";
            this.btnCheckAll.UseVisualStyleBackColor = true;
            this.btnCheckAll.Click += new System.EventHandler(this.btnCheckAll_Click);
            // 
            // btnSQMajor
            // 
            this.btnSQMajor.Location = new System.Drawing.Point(426, 20);
            this.btnSQMajor.Name = "btnSQMajor";
            this.btnSQMajor.Size = new System.Drawing.Size(75, 23);
            this.btnSQMajor.TabIndex = 10;
            this.btnSQMajor.Text = "授权专业";
            this.btnSQMajor.UseVisualStyleBackColor = true;
            this.btnSQMajor.Click += new System.EventHandler(this.btnSQMajor_Click);
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(538, 571);
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.GroupBox2);
            this.Controls.Add(this.GroupBox1);
            this.Controls.Add(this.rictxtLog);
            this.Name = "Form1";
            this.Text = "锁V2";
            this.Load += new System.EventHandler(this.Form1_Load);
            this.GroupBox2.ResumeLayout(false);
            this.GroupBox2.PerformLayout();
            this.GroupBox1.ResumeLayout(false);
            this.groupBox3.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        internal System.Windows.Forms.GroupBox GroupBox2;
        internal System.Windows.Forms.Button btnLockID;
        internal System.Windows.Forms.TextBox txtLockID;
        internal System.Windows.Forms.Button btnPoll;
        internal System.Windows.Forms.GroupBox GroupBox1;
        internal System.Windows.Forms.Button btnCheckLock;
        internal System.Windows.Forms.Button btnLogin;
        internal System.Windows.Forms.Button btnCheckInfo;
        internal System.Windows.Forms.Button btnLoginOut;
        internal System.Windows.Forms.Button btnGetToken;
        internal System.Windows.Forms.RichTextBox rictxtLog;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.Button btnCheckAll;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private System.Windows.Forms.Button btnNoCheckAll;
        internal System.Windows.Forms.Button btnOnline;
        private System.Windows.Forms.Button btnSQMajor;
    }
}
