/*
 * A trial-check task: always enabled, run in the background, with an interval of 3600. Execute
 * forwards to Run. Run calls AppInfo.g and stops if AppInfo.f returns true. If AppInfo.e returns
 * true, Run restores the main window and asks whether to register, and the application exits
 * unless the user answers Yes and the registration dialog returns OK. Otherwise Run posts a
 * "TrialDaysRemained" notice showing AppInfo.d() with a Register action. The handler subscribed in
 * the constructor removes that same notice once AppInfo.f returns true.
 */
using System;
using System.Security.Cryptography;

using System.Windows.Forms;

class TrialCheckTask : ITask
    {
        public TrialCheckTask()
        {
            AppInfo.b(AppInfo_StateChanged);
        }

        private static void AppInfo_StateChanged(object sender, EventArgs e)
        {
            if (AppInfo.f())
                NoticeBoard.Remove("TrialDaysRemained");
        }

        public string GetName()
        {
            return "TrialCheckTask";
        }

        public double GetInterval()
        {
            return 3600;
        }

        public void Run()
        {
            DialogResult r;

            AppInfo.g();

            if (AppInfo.f())
                return;

            if (AppInfo.e())
            {
                MainForm.RestoreWindow();
                r = ErrorLogger.AskQuestion("Your trial time has elapsed, would you like to register?",
                    MainForm.Instance);
                // Declining either the question or the registration dialog calls MainForm.c and
                // stops here.
                if (r != DialogResult.Yes)
                {
                    MainForm.ExitApplication();
                    return;
                }

                r = ((Form)new cs()).ShowDialog(MainForm.Instance);

                if (r != DialogResult.OK)
                {
                    MainForm.ExitApplication();
                    return;
                }
            }
            else
            {
                // The notice is added again on every run that reaches this branch, under the key
                // that AppInfo_StateChanged removes.
                NoticeBoard.Add(new ActionNotice("TrialDaysRemained", NoticeSeverity.Info,
                    Localizer.GetString(1725, "Trial", new object[0]),
                    string.Format(
                        Localizer.GetString(1726, "You have {0} days until your trial expires. Please, register.", new object[0]),
                    AppInfo.d()),
                    Localizer.GetString(1727, "Register", new object[0]), ShowRegistrationForm));

            }
        }

        /// <summary>
        /// Explicit interface implementation: Execute is reachable only through an ITask reference,
        /// while Run stays public.
        /// </summary>
        void ITask.Execute()
        {
            this.Run();
        }

        private static void ShowRegistrationForm()
        {
            new cs().ShowDialog();
        }

        public bool IsEnabled()
        {
            return true;
        }

        public bool RunsInBackground()
        {
            return true;
        }
    }
