/*
 * Holds one gEMA row as typed values: the worker's NSS under an employer registry, the movement
 * with its date, days and daily salary, and the monthly fee breakdown split into employer and
 * worker parts, ending in a total.
 */
using System;

namespace IndexPDFCore.EntityObject
{
    /// <summary>
    /// Renglón del libro gEMA (emisión mensual anticipada del IMSS).
    /// </summary>
    public class CLS_EMA_INFO
    {
        public int Id { get; set; }
        public string EmployerRegistry { get; set; }
        /// <summary>
        /// This has the same name as the gEMA column that CLS_SUAM_DAL.GetOnlySUAM compares with
        /// SUA affiliation numbers.
        /// </summary>
        public string NSS { get; set; }
        public string NameEmployer { get; set; }
        public int OriginofMov { get; set; }
        public int TypeMov { get; set; }
        /// <summary>
        /// Without assignment this stays DateTime.MinValue, because the type is not nullable.
        /// </summary>
        public DateTime DateMov { get; set; }
        public int Days { get; set; }
        public decimal DailySalary { get; set; }
        public decimal FixedFee { get; set; }
        public decimal EmployerSurplus { get; set; }
        public decimal Laborsurplus { get; set; }
        public decimal BenefitsEmployeMoney { get; set; }
        public decimal WorkersMoneyBenefits { get; set; }
        public decimal MedicalExpensesEmployedPensioners { get; set; }
        public decimal MedicalExpensesWorkersPensioners { get; set; }
        public decimal WorkRisks { get; set; }
        public decimal DisabilityEmployerLife { get; set; }
        public decimal DisabilityWorkerLife { get; set; }
        public decimal NurseriesSocialBenefits { get; set; }
        /// <summary>
        /// This is held independently of the other amounts; nothing here computes it from them.
        /// </summary>
        public decimal Total { get; set; }
    }
}
