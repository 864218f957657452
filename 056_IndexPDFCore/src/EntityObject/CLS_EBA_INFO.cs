/*
 * Holds one gEBA row as typed values: the worker's NSS under an employer registry, the movement
 * that produced the row, its days and daily salary, and the bimonthly retirement,
 * severance/old-age and Infonavit amounts with their subtotals and total.
 */
using System;

namespace IndexPDFCore.EntityObject
{
    /// <summary>
    /// Renglón del libro gEBA (emisión bimestral anticipada: RCV e Infonavit).
    /// </summary>
    public class CLS_EBA_INFO
    {
        public int Id { get; set; }
        public string EmployerRegistry { get; set; }
        /// <summary>
        /// This has the same name as the gEBA column that CLS_SUAB_DAL.GetOnlySUAB compares with
        /// SUA affiliation numbers.
        /// </summary>
        public string NSS { get; set; }
        public string NameEmployer { get; set; }
        public int OriginofMov { get; set; }
        public int TypeMov { get; set; }
        /// <summary>
        /// This is a non-nullable DateTime, so an unassigned movement date reads as
        /// DateTime.MinValue.
        /// </summary>
        public DateTime DateMov { get; set; }
        public int Days { get; set; }
        public decimal DailySalary { get; set; }
        public decimal Retirement { get; set; }
        public decimal SeveranceEmployerOldAge { get; set; }
        public decimal SeveranceOldAgeWorker { get; set; }
        public decimal RCVSubtotal { get; set; }
        public string DiscountType { get; set; }
        public decimal DiscountValue { get; set; }
        public string CreditNumber { get; set; }
        public decimal Amortization { get; set; }
        public decimal InfonavitSubtotal { get; set; }
        public decimal Total { get; set; }
    }
}
