/*
 * Starts a skinned WinForms app that shows XtraForm3. Main applies visual styles and the skin,
 * then LoadMainConfiguration reads the command line; with arguments it runs XtraForm3 with the
 * parsed mode and number and exits the process, so Main's default XtraForm3(false, 1) runs only
 * without arguments or after a caught exception.
 */
using System;
using DevExpress.Skins;
using DevExpress.UserSkins;
using DevExpress.LookAndFeel;
using System.Windows.Forms;
using static System.Environment;

namespace ChkVersion
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            SkinManager.EnableFormSkins();
            BonusSkins.Register();
            UserLookAndFeel.Default.SetSkinStyle("DevExpress Style");

            LoadMainConfiguration();
            Application.Run(new XtraForm3(false, 1));
        }

        static void LoadMainConfiguration()
        {
            try
            {
                //Check Command Line
                string[] arguments = Environment.GetCommandLineArgs();

                //Load Main Configuration
                if (arguments.Length > 1)
                {
                    string m_Mode = arguments[1];
                    bool m_Automatic;

                    //True=1 (Automatic)
                    //False=anything else (Manual)
                    if (m_Mode == "1")
                        m_Automatic = true;
                    else
                        m_Automatic = false;                   

                    // Defaults to 1 when there is no third argument; a non-numeric value such as
                    // "abc" makes Convert.ToInt32 throw, which the catch below handles.
                    string m_senden = "1";

                    if (arguments.Length > 2)
                        m_senden = arguments[2];

                    XtraForm3 zza = new XtraForm3(m_Automatic, Convert.ToInt32(m_senden));
                    Application.Run(zza);
                    // Ending the process here keeps Main from opening a second form after this one
                    // closes.
                    Exit(0);
                }
            }
            catch (Exception er)
            {
                // After the message, control returns to Main, which opens the default form.
                MessageBox.Show(er.TargetSite.Name + @" ::: " + er.Message);
            }
        }
    }
}
