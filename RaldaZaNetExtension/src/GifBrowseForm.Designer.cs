using System.Windows.Forms;

namespace RaldaZa.NetExtension
{
    partial class GifBrowseForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.wbGif = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            // 
            // wbGif
            // 
            this.wbGif.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wbGif.Location = new System.Drawing.Point(0, 0);
            this.wbGif.MinimumSize = new System.Drawing.Size(20, 20);
            this.wbGif.Name = "wbGif";
            this.wbGif.ScrollBarsEnabled = false;
            this.wbGif.Size = new System.Drawing.Size(1170, 718);
            this.wbGif.TabIndex = 1;
            // 
            // GifBrowseForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1170, 718);
            this.Controls.Add(this.wbGif);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "GifBrowseForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "GifBrowseForm";
            this.ResumeLayout(false);
        }

        #endregion

        internal WebBrowser wbGif;
    }
}
