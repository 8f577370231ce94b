/*
 * Test harness that calls lock and licensing library methods from buttons and writes each result
 * to the rich text log, prefixed with the current time. Form1_Load adds one checkbox per
 * SpecialtyProductEnum name, the select-all and select-none buttons toggle them, and the check
 * button parses each checked box's text back into that enum. Every log line goes through
 * LogAppendText, which uses Invoke so that the lock exit event and the polling callbacks can also
 * write to the log.
 */
using System;
using System.Windows.Forms;
using DogClass;

namespace TestLockDomeV2
{
    public partial class Form1 : Form
    {
        public Form1()
        {
            InitializeComponent();
            LockClass.SWSLLockClass.LockExitingEvent += SWSLLockClass_LockExitingEvent;
            // The designer does not wire btnGetToken, so its Click handler is attached here.
            btnGetToken.Click += btnUpdateToken_Click;
        }

        private void btnLockID_Click(object sender, EventArgs e)
        {
            string lockIDs = txtLockID.Text;
            int res = 0; 
            SSLockClass.OpenCommonMod();
            // The text is split on commas without trimming, so the default
            // "21601,21602,21603,22311" gives four IDs, each checked three ways; a result of 1 is
            // logged as success and any other value as failure.
            foreach (var item in lockIDs.Split(','))
            {
                res = SSLockClass.CheckValidRegInfoNew(item, 0);
                LogAppendText($"CheckValidRegInfoNew(item, 0)方法传值：{item}  结果：{(res == 1 ? "成功" : "失败")}");
                res = SSLockClass.CheckValidRegInfo(item, 0);
                LogAppendText($"CheckValidRegInfo(item, 0)方法传值：{item}  结果：{(res == 1 ? "成功" : "失败")}");
                // int.Parse throws on an item that is not a number, such as "abc" or the empty
                // item left by a trailing comma, and that ends the loop; surrounding spaces like "
                // 21602" still parse.
                res = SSLockClass.CheckValidRegInfo(int.Parse(item));
                LogAppendText($"CheckValidRegInfo(item)方法传值：{item}  结果：{(res == 1 ? "成功" : "失败")}");
            }
        }

        private void LogAppendText(string v)
        {
            Action<string> action = (s) =>
            {
                rictxtLog.AppendText($"{DateTime.Now.ToLongTimeString()} -> {s}\n");
                rictxtLog.ScrollToCaret();
            };
            // Invoke runs the append on the thread that owns the log box and waits for it to
            // finish.
            this.rictxtLog.Invoke(action, v);
        }

        private void btnPoll_Click(object sender, EventArgs e)
        {
            LogAppendText("------开始检测同一帐号踢出---------");

            // LogTxt is a static delegate, so each click replaces the previous one rather than
            // adding to it.
            LockCheckHelper.LogTxt = (txt) =>
            {
                LogAppendText(txt);
            };

            // The callback logs a line each time the helper reports the same account.
            LockCheckHelper.开始检测同一帐号踢出(() =>
            {
                LogAppendText("------存在同一帐号---------");
            });

        }

        private void btnCheckLock_Click(object sender, EventArgs e)
        {
            LogAppendText("------验证专业开始-----");
            foreach (var item in flowLayoutPanel1.Controls)
            {
                var check = item as CheckBox;
                // Only checked CheckBox children are tested; Enum.Parse works because Form1_Load
                // set each box's text to an enum name.
                if (check != null && check.Checked)
                {
                    var result = LockClass.SWSLLockClass.IsCheckMajor((LockClass.SpecialtyProductEnum)Enum.Parse(typeof(LockClass.SpecialtyProductEnum), check.Text));
                    // Item1 is the pass flag and Item2 the message.
                    LogAppendText($"{check.Text}, 结果：{(result.Item1 ? "成功" : "失败")} , 信息：{result.Item2}");
                }
            }
            LogAppendText("------验证专业结束-----");
        }

        private void btnCheckInfo_Click(object sender, EventArgs e)
        {
            var info = LockClass.SWSLLockClass.LockBLL.GetUserInfo();
            // A null result is logged as the text "null".
            if (info != null)
            {
                LogAppendText($"GetBackUserApplyInfo:{info.ToString()}");
            }
            else
            {
                LogAppendText($"GetBackUserApplyInfo:null");
            }
        }

        private void Form1_Load(object sender, EventArgs e)
        {
            //加载专业
            var alltype = Enum.GetNames(typeof(LockClass.SpecialtyProductEnum));

            foreach (var item in alltype)
            {
                CheckBox check = new CheckBox();
                check.Text = item;
                // All boxes start checked, so clicking the check button right away tests every
                // enum value.
                check.Checked = true;
                flowLayoutPanel1.Controls.Add(check);
            }
        }

        private void SWSLLockClass_LockExitingEvent(object sender)
        {
            LogAppendText("锁退出事件 LockExitingEvent");
        }

        private void btnCheckAll_Click(object sender, EventArgs e)
        {
            foreach (var item in flowLayoutPanel1.Controls)
            {
                var check = item as CheckBox;
                if (check != null)
                    check.Checked = true;
            }
        }

        private void btnNoCheckAll_Click(object sender, EventArgs e)
        {
            foreach (var item in flowLayoutPanel1.Controls)
            {
                var check = item as CheckBox;
                if (check != null)
                    check.Checked = false;
            }
        }

        private void btnLogin_Click(object sender, EventArgs e)
        {
            var isok = LockClass.SWSLLockClass.UserLogin(true);

            LogAppendText($"{(isok ? "登录成功" : "登录失败")}");
        }

        private void btnUpdateToken_Click(object sender, EventArgs e)
        {
        }

        private void btnOnline_Click(object sender, EventArgs e)
        {
            // Logs whether the device is present, then whether the session is online.
            LogAppendText($" CheckDogExist ： {SSLockClass.CheckDogExist()}");

            var isok = LockClass.SWSLLockClass.IsOnLine();
            LogAppendText($"{(isok ? "在线" : "不在线")}");
        }

        private void btnLoginOut_Click(object sender, EventArgs e)
        {
            LockClass.SWSLLockClass.UserLoginOut();
        }

        private void btnSQMajor_Click(object sender, EventArgs e)
        {
            string[] items = null;
            string[] itemids = null;
            // GetNameValues fills both arrays through ref, and only the names are logged; if items
            // is left null, the foreach throws NullReferenceException.
            LockClass.AllLoginClass.GetNameValues(ref items, ref itemids);

            foreach (var item in items)
            {
                LogAppendText($"{item}");
            }
        }
    }
}
