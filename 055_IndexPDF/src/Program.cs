/*
 * Starts IndexPDF. It checks that the system and user databases can be reached, switches the
 * culture to es-MX, authenticates the user named in the first two arguments and runs the menu
 * option named by the third, passing any further arguments as parameters. GetConfiguracionGeneral
 * must run first because it stores the configuration in MOD_CONFIG.CONFIG, the global from which
 * the data-layer constructors read their connection string.
 */
using System;
using System.Data.SqlClient;
using System.Windows.Forms;
using LORVAVEX.PROCNASA.BusinessLayer;
using LORVAVEX.PROCNASA.Classes;
using IndexPDF.Class;

namespace IndexPDF
{
    /// <summary>
    /// Entrada de IndexPDF.exe como la arrancan los renglones de menú que registra CHK_BAL:
    /// IndexPDF.exe &lt;usuario&gt; &lt;contraseña&gt; &lt;clave&gt; [parámetros].
    /// </summary>
    static class Program
    {
        /// <summary>
        /// Windows Forms needs a single-threaded apartment on the UI thread.
        /// </summary>
        [STAThread]
        static void Main(string[] aArrgs)
        {
            try
            {
                // Nothing else runs when either database is unreachable; the reason has already
                // been shown.
                if (!GetConfiguracionGeneral()) return;

                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("es-MX");

                // User, password and option key are required. For example, three arguments run the
                // option with an empty parameter list, and five pass two parameters.
                if (aArrgs.Length > 2)
                {
                    // On success the global user is loaded by login. An unknown user or a wrong
                    // password ends the program after the message.
                    if (CLS_USUARIO.ExistUsuario_(aArrgs[0], aArrgs[1]))
                        LORVAVEX.PROCNASA.GLOBAL.MOD_CONFIG.gUsuario = CLS_USUARIO.GetUsuaurioByLogin_(aArrgs[0]);
                    else
                    {
                        MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return;
                    }

                    CLS_MenuOptions oMenuOption = new CLS_MenuOptions(aArrgs[2]);
                    for (int i = 3; i < aArrgs.Length; i++)
                        oMenuOption.ParameterList.Add(aArrgs[i]);
                    oMenuOption.PerformOption();
                }
                else
                    MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Main : " + ex.Message);
            }
        }

        private static bool GetConfiguracionGeneral()
        {
            try
            {
                // Reads the stored settings and then mirrors the connection strings into the
                // CONN_STRING fields; the book string reuses the system connection.
                CLS_Config99 mCONFIG = new CLS_Config99("Lorvavex");
                mCONFIG.Read();
                mCONFIG.CONN_STRING_SIST = mCONFIG.SystemConnectionString;
                mCONFIG.CONN_STRING_PASS = mCONFIG.PassConnectionString;
                mCONFIG.CONN_STRING_BOOK = mCONFIG.SystemConnectionString;
                LORVAVEX.PROCNASA.GLOBAL.MOD_CONFIG.CONFIG = mCONFIG;

                try
                {
                    // Each connection is opened once and disposed, only to prove that the database
                    // is reachable.
                    using (SqlConnection cn = new SqlConnection(mCONFIG.SystemConnectionString)) cn.Open();
                }
                catch (Exception)
                {
                    MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return false;
                }
                try
                {
                    using (SqlConnection cn = new SqlConnection(mCONFIG.PassConnectionString)) cn.Open();
                }
                catch (Exception)
                {
                    MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return false;
                }
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show("GetConfiguracionGeneral : " + ex.Message);
                return false;
            }
        }
    }
}
