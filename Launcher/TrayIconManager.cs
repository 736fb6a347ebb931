/*
 * Ties the tray icon to the health checker, the activity monitor and the main form. The
 * constructor loads the icon image and subscribes to mouse moves, health updates and activity
 * shown or hidden, then builds the main form. The activity handlers depend on that form, because
 * they marshal through mainForm.Invoke. Activity events set the icon's value and show or hide the
 * icon on the form's thread. Mouse moves rebuild the tooltip from the current measurements. Health
 * updates copy fresh drive records into the form and rebuild its node tree.
 */
using System;
using System.Reflection;
using System.Diagnostics;
using System.ServiceProcess;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.VisualBasic;

public class TrayIconManager
    {
        /// <summary>
        /// Public fields: notifier is set in the constructor and mainForm in CreateMainForm.
        /// </summary>
        public TrayIcon notifier;
        public MainForm mainForm;
        private readonly HealthCheckTask healthChecker;
        private readonly HddActivityMonitor activityMonitor;
        private readonly bool noHide;

        
        public TrayIconManager(HealthCheckTask healthChecker, HddActivityMonitor activityMonitor, bool noHide)
        {
            Image img = EmbeddedResources.LoadImage("disk.png");

            this.notifier = new TrayIcon(img);
            this.notifier.MouseMove += new MouseEventHandler(trayIcon_MouseMove);

            this.healthChecker = healthChecker;
            // healthChecker may be null, and CreateMainForm also allows for that. activityMonitor
            // is used with no null check, so it must be non-null.
            if (this.healthChecker != null)
                this.healthChecker.AddUpdatedHandler(new EventHandler(healthChecker_Updated));

            this.activityMonitor = activityMonitor;
            this.noHide = noHide;
            this.activityMonitor.AddActivityShown(activityMonitor_ActivityShown);
            this.activityMonitor.AddActivityHidden(activityMonitor_ActivityHidden);

            ActivityLog.Write("Tray Icon stuff created");

            this.CreateMainForm();

            ActivityLog.Write("Main form crteated");
        }

        /// <summary>
        /// Hooked to Application.ApplicationExit in CreateMainForm, so the icon is removed when the
        /// application exits.
        /// </summary>
        private void trayIcon_exit(object s, EventArgs e)
        {
            this.notifier.HideIcon();
        }

        private static void mainForm_StateChanged(object sender, ToggleEventArgs e)
        {
        }

        /// <summary>
        /// Only the left button toggles the main form; other buttons are ignored.
        /// </summary>
        private static void trayIcon_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
                MainForm.ToggleVisibility();
        }

        private void activityMonitor_ActivityHidden(object sender, EventArgs e)
        {
            // Hiding the activity resets the displayed load to zero.
            this.notifier.SetValue(0);
            // Hidden on the main form's thread, where it was made: hidden from this one, Mono waits
            // for a message that only that thread reads, while that thread waits for Mono's lock.
            if (this.notifier.IsVisible())
                this.mainForm.Invoke(new MethodInvoker(this.notifier.HideIcon));
        }

        private void activityMonitor_ActivityShown(object sender, EventArgs e)
        {
            // The int cast drops any fraction, so a load of 37.8 is shown as 37.
            this.notifier.SetValue((int)this.activityMonitor.GetLoad());

            // The context menu is created lazily, only the first time an activity sample finds
            // none attached.
            // Made on the main form's thread: Mono hands a tray icon's mouse and tooltip messages
            // to the thread that made it, and this one runs no message loop.
            if (!this.notifier.IsVisible())
                this.mainForm.Invoke(new MethodInvoker(() => this.notifier.Show(CreateContextMenu())));
        }

        private void trayIcon_MouseMove(object sender, MouseEventArgs e)
        {
            string tip;

            try
            {
                // Three tooltip shapes are possible. Full statistics appear when there is at least
                // one SMART drive or a positive maximum temperature. Otherwise, if
                // ShowHddsActivity is set (default true), the product name and total activity
                // appear. In all other cases only the product name appears. In the format string
                // the lines use indices {3}, {2}, {1}, {0}, so activity comes first although it is
                // the last argument. Example: a load of 12.345 is formatted as "12.3".
                if (MeasurementTracker.SmartDriveCount > 0 || MeasurementTracker.MaxTemperature > 0)
                {
                    // The scale is stored as an int, and Celsius is used when no value is stored.
                    TemperatureScale scale = (TemperatureScale)AppSettings.GetValue("CurrentTempScale", (int)TemperatureScale.Celsius);
                    string temperature = TemperatureConverter.ConvertFromCelsius(scale, MeasurementTracker.MaxTemperature) + " " + TemperatureConverter.GetUnitSymbol(scale);

                    this.notifier.SetTrayText(string.Format(Localizer.GetString(1815, "Activity", new object[0]) + ": {3}%\r\n" +
                                            Localizer.GetString(629, "Perf", new object[0]) + ": {2}%\r\n" +
                                            Localizer.GetString(630, "Health", new object[0]) + ": {1}%\r\n" +
                                            Localizer.GetString(631, "Temp", new object[0]) + ": {0}",
                        temperature, MeasurementTracker.MinHealth, MeasurementTracker.MinPerformance,
                        Strings.Format(this.activityMonitor.GetLoad(), "0.0")));
                }
                else if (AppSettings.GetValue("ShowHddsActivity", true))
                {
                    tip = string.Format("{0}\r\n" + Localizer.GetString(1814, "Total HDD activity", new object[0]) + ": {1}%",
                        Project.ProductName, Strings.Format(this.activityMonitor.GetLoad(), "0.0"));

                    // A tray tooltip is limited to 63 characters plus a terminating null. A tip of
                    // 64 or more characters is replaced with the fixed name rather than cut short.
                    this.notifier.SetTrayText(tip.Length < 64 ? tip : "HDD Observer");
                }
                else
                {
                    this.notifier.SetTrayText(Project.ProductName);
                }
            }
            catch (Exception ex)
            {
                ErrorLogger.LogError(ex);
            }
        }

        /// <summary>
        /// The form gets the health checker's current records, or an empty array when there is no
        /// checker.
        /// </summary>
        public void CreateMainForm()
        {
            DriveSnapshot[] drives;      
            
            if (this.healthChecker != null)
            {
                 drives = this.healthChecker.Records();
            }
            else
            {
                drives = new DriveSnapshot[0];
            }
             
            this.mainForm = new MainForm(drives);

            // The form is placed off-screen while its handle and controls are created, so it never
            // flashes at a default position. It joins the taskbar before it has a handle: Mono
            // remakes the window of a form whose ShowInTaskbar changes, and maps it though hidden.
            this.mainForm.Location = new Point(10000, 10000);
            this.mainForm.ShowInTaskbar = true;
            this.mainForm.CreateControl();
            this.mainForm.EnsureHandle();

            // Centres the form in the primary working area using integer division. Example: a
            // 1920×1040 area and an 800×600 form give (560, 220).
            int x = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - mainForm.Width) / 2;
            int y = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - mainForm.Height) / 2;
            mainForm.Location = new Point(x, y);

            MainForm.StateChanged += new EventHandler<ToggleEventArgs>(mainForm_StateChanged);
            Application.ApplicationExit += this.trayIcon_exit;

            // OnIconVisibilityChanged receives only IconVisibilityChanged events from the bus.
            EventBus.Instance().Subscribe(new EventCallback(this.OnIconVisibilityChanged), new EventKind[] { EventKind.IconVisibilityChanged }
                );
        }

        public void ShowMainForm()
        {
            this.mainForm.ShowWindow();
        }

        /// <summary>
        /// If IsFirstTimeStarted is stored as false and noHide is off, this toggles the form
        /// between hidden and shown. Otherwise it stores "False" (the text of false.ToString()) and
        /// shows the form. Example: on a first run with no stored value, the default true leads to
        /// the else branch. With noHide on, the else branch always runs.
        /// </summary>
        public void CheckFirstTimeStart()
        {
            if (!AppSettings.GetValue("IsFirstTimeStarted", true) && !this.noHide)
            {
                if (this.mainForm.Visible)
                    this.mainForm.HideWindow();
                else
                    this.mainForm.ShowWindow();
            }
            else
            {
                AppSettings.SetValue("IsFirstTimeStarted", false.ToString());
                this.mainForm.ShowWindow();
            }
        }

        /// <summary>
        /// Each call builds a new menu, with "Hide Icon" first, followed by the items from
        /// MainForm.BuildTrayMenuItems.
        /// </summary>
        private static ContextMenuStrip CreateContextMenu()
        {
            ContextMenuStrip menu = new ContextMenuStrip();


            menu.Items.Add(new ToolStripMenuItem(Localizer.GetString(1803, "Hide Icon", new object[0]), null, HideIconClicked));

            menu.Items.AddRange(MainForm.BuildTrayMenuItems());

            return menu;
        }     

        /// <summary>
        /// Does not hide the icon itself. It stores ShowHddsActivity as "False", which the
        /// mouse-move tooltip reads, and publishes the activity-visibility and settings-changed
        /// events.
        /// </summary>
        private static void HideIconClicked(object sender, EventArgs e)
        {
            AppSettings.SetValue("ShowHddsActivity", false.ToString());

            EventBus.Instance().Publish(new DriveDataSnapshot(EventKind.HddActivityVisibilityChanged));
            EventBus.Instance().Publish(new DriveDataSnapshot(EventKind.SettingsChanged));
        }


        /// <summary>
        /// Records are copied into the form even before its handle exists. The tree is rebuilt only
        /// once the handle exists, on the form's thread, and Invoke blocks until that is done.
        /// </summary>
        private void healthChecker_Updated(object sender, EventArgs e)
        {
            if (this.mainForm != null)
            {
                this.mainForm.Drives = this.healthChecker.Records();

                if (this.mainForm.IsHandleCreated == true)
                    this.mainForm.Invoke(new MethodInvoker(this.mainForm.BuildNodeTree));
            }
        }

        public void OnIconVisibilityChanged(DriveDataSnapshot sender)
        {
            // Value must hold a boxed bool; any other type makes the unboxing cast throw.
            bool animationEnabled = (bool)sender.Value;

            this.notifier.SetBlinking(animationEnabled);
        }    
    }
