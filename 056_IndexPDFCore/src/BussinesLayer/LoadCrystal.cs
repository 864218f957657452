/*
 * Builds a report data source: fetches one table for the given id, names it BookHeader, writes the
 * resulting DataSet to TMPI/data.xml, and returns it.
 */
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using System;
using System.Data;
using System.IO;

namespace IndexPDFCore.BussinesLayer
{
    public class LoadCrystal
    {
       
        public DataSet GetReportDataSource(int IdDet)
        {
            try
            {                
                DataSet ds = new DataSet();
                CLS_IndexPDF_BAL oCLS_IndexPDF = new CLS_IndexPDF_BAL();
                DataTable dt = oCLS_IndexPDF.GetData(IdDet);

                // TMPI is relative to the process's current working directory, and WriteXml would
                // fail if the folder did not exist.
                if (!Directory.Exists("TMPI"))
                {
                    Directory.CreateDirectory("TMPI");
                }
                dt.TableName = "BookHeader";
                ds.Tables.Add(dt);
                // Every call overwrites the same data.xml file.
                ds.WriteXml($"TMPI/data.xml");
                return ds;

            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
      
    }
}
