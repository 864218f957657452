namespace IndexPDFCore.EntityObject
{
    /// <summary>
    /// Renglón del libro de configuración: registro patronal y sus directorios de entrada y salida.
    /// </summary>
    public class CLS_Config_INFO
    {
        public int Id { get; set; }
        public string EmployerRegistry { get; set; }
        public string DirectoryIn { get; set; }
        public string DirectoryOut { get; set; }
    }
}
