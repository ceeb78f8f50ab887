/*
 * Shows a small always-on-top progress window while a background worker runs cleanup, then ends
 * the application's message loop. Load starts a 7-second WinForms timer that nudges the progress
 * bar, and a BackgroundWorker that calls Tasks.remOtherMSI and then runs HPHASUtil.exe from the
 * temp folder with /hascleanup, waiting for it to exit. When the worker completes, the timer
 * stops, the bar is set to 100 and the form closes. The bar's movement comes from the timer alone
 * and does not reflect the worker's real progress.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.ComponentModel;

namespace UninstallHPSA
{
    public partial class PostInstall : Form
    {
        delegate void SetTextCallback();
        delegate void UpdateProgress();
        private Timer tim;
        private BackgroundWorker bgWorker;
        private int iCounter;
        csSettings ISSettings = new csSettings();

        /// <summary>
        /// Hiding happens before InitializeComponent when bIsSilent is set. The label text is then
        /// replaced by the translated "Instal_removing" string; because getResourceTranslation
        /// returns "" on any failure, a failed lookup leaves the label blank.
        /// </summary>
        public PostInstall(bool bIsSilent)
        {
            if (bIsSilent)
            {
                Visible = false;
            }
            InitializeComponent();
            lblMessage.Text =
            ISSettings.getResourceTranslation("Instal_removing");
        }
        private void PostInstall_Load(object sender, EventArgs e)
        {
            this.WindowState = FormWindowState.Normal;
            iCounter = 0;
            tim = new Timer();
            // The timer fires every 7000 ms, so the bar moves at most one step every seven
            // seconds.
            tim.Interval = 7000;
            tim.Tick += new EventHandler(tim_Tick);
            tim.Start();
            // The bar starts at 20, which falls in the fastest band of updateProgress.
            progressBar1.Value = 20;
            progressBar1.Enabled = true;
            bgWorker = new BackgroundWorker();
            bgWorker.DoWork += new DoWorkEventHandler(bgWorker_DoWork);
            bgWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(bgWorker_RunWorkerCompleted);
            bgWorker.RunWorkerAsync();
        }
        private void tim_Tick(object sender, EventArgs e)
        {
            iCounter++;
            UpdateProgress progDel = new UpdateProgress(updateProgress);
            // Invoke runs updateProgress on the form's own thread, where the progress bar can be
            // changed.
            Invoke(progDel);
        }
        /// <summary>
        /// This Delegate is used by tim_Tick to Update the Progress bar in main thread.
        ///  </summary>
        private void updateProgress()
        {
            // The step shrinks as the bar fills: +4 below 30, +3 from 30 to 59, +2 from 60 to 89,
            // +1 from 90 to 99. Traced from 20: 24, 28, 32, 35 … 59, 62, 64 … 88, 90, 91 … 100. At
            // 100, the first check sets 30, and the later band check adds 3 in the same call,
            // giving 33, so the bar loops for as long as the worker runs.
            try
            {
                if (progressBar1.Value < 101)
                {
                    if (progressBar1.Value > 99)
                    {
                        progressBar1.Value = 30;
                    }
                    if (progressBar1.Value > 89 && progressBar1.Value < 100)
                    {
                        progressBar1.Value = progressBar1.Value + 1;
                    }
                    if ((progressBar1.Value < 90 && progressBar1.Value > 59))
                    {
                        progressBar1.Value = progressBar1.Value + 2;
                    }
                    else if (progressBar1.Value < 60 && progressBar1.Value > 29)
                    {
                        progressBar1.Value = progressBar1.Value + 3;
                    }
                    else if (progressBar1.Value < 30)
                    {
                        progressBar1.Value = progressBar1.Value + 4;
                    }
                }
            }
            catch
            {
                // If setting the value throws, the bar falls back to its starting value of 20.
                progressBar1.Value = 20;
            }
        }

        /// <summary>
        /// Runs once the worker finishes, whether or not its work succeeded, because DoWork
        /// swallows every exception. Stopping the timer first keeps a late tick from changing the
        /// bar while the form closes.
        /// </summary>
        private void bgWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (tim != null)
            {
                tim.Stop();
            }
            progressBar1.Value = 100;
            Close();
            Application.Exit();

        }
        /// <summary>
        /// HPHASUtil.exe is expected in temp because Main copies it there before this window is
        /// shown, but only on a non-upgrade run. If the file is missing, Start throws, the catch
        /// swallows it, and the window still closes.
        /// </summary>
        private void bgWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                Tasks.remOtherMSI();
                Process setupProcess = new Process();
                setupProcess.StartInfo.FileName = Environment.GetEnvironmentVariable("temp") + @"\HPHASUtil.exe";
                setupProcess.StartInfo.Arguments = "/hascleanup";
                setupProcess.StartInfo.CreateNoWindow = true;
                setupProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
                setupProcess.Start();
                setupProcess.WaitForExit();               
                setupProcess.Dispose();
              
            }
            catch { }


        }
    }




}
