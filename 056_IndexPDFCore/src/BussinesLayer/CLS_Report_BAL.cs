/*
 * Builds reconciliation tables that compare, worker by worker, IMSS-side figures against SUA
 * figures, once for a monthly period and once for a bimonthly one. Each report method loads its
 * tables through the data-access classes and walks the IMSS worker list. It matches SUA rows and
 * IMSS movement rows by NSS and writes one row per worker, with a true/false difference flag
 * beside each compared pair. Rows present on only one side are appended afterwards without
 * comparison. The finished table reaches the caller through CLS_BackgroundCallBack events rather
 * than a return value, and failures are rethrown with the method name prefixed to the message.
 */
using System;
using System.Data;
using System.Linq;
using LORVAVEX.PROCNASA.BackgroundTask;

namespace IndexPDFCore.BussinesLayer
{
    /// <summary>
    /// Keeps no report state between calls apart from the data-access objects; every report table
    /// is built fresh inside the method that sends it.
    /// </summary>
    public class CLS_Report_BAL
    {
        /// <summary>
        /// Data-access object for the bimonthly IMSS-side tables. The constructor creates it, every
        /// GetDataBiMonthly call replaces it with a new instance, and GetDate uses it for any Type
        /// other than 1.
        /// </summary>
        CLS_EBA_BAL EBABAL;
        /// <summary>
        /// Data-access object for the monthly IMSS-side tables, used by GetDataMonthly and by
        /// GetDate when Type is 1.
        /// </summary>
        CLS_EMA_BAL EMABAL;
        /// <summary>
        /// Data-access object for bimonthly SUA rows. The constructor leaves it null and
        /// GetDataBiMonthly assigns it before first use, so other code must not read it before that
        /// method has run.
        /// </summary>
        CLS_SUAB_BAL SUABBAL;
        /// <summary>
        /// Data-access object for monthly SUA rows, read only by GetDataMonthly.
        /// </summary>
        CLS_SUAM_BAL SUAMBAL;

        /// <summary>
        /// Creates the monthly objects and the bimonthly EBA object up front, so GetDataMonthly and
        /// GetDate work right after construction; the bimonthly SUA object is left for
        /// GetDataBiMonthly.
        /// </summary>
        public CLS_Report_BAL()
        {
            EMABAL = new CLS_EMA_BAL();
            EBABAL = new CLS_EBA_BAL();
            SUAMBAL = new CLS_SUAM_BAL();
        }

        /// <summary>
        /// A worker with exactly one SUA row gets days, salary and each contribution compared. More
        /// than one SUA row produces one uncompared row per SUA entry, marked Inconsistency. No SUA
        /// row produces nothing in this first pass. IMSS-only and SUA-only rows follow. The table
        /// reaches the caller only through the LOADONGRIDMONTHLY event.
        /// </summary>
        public void GetDataMonthly(CLS_BackgroundCallBack CallBack)
        {
            try
            {
                // One row per IMSS worker. This table drives the main loop and also supplies the
                // name, the daily salary and the Total shown in a mismatch message.
                DataTable DtTable = EMABAL.GetAllOnly();
                // All IMSS movement rows. The rows for the current NSS are copied out below and
                // summed with DataTable.Compute, so a worker with several movements is compared on
                // totals across them.
                DataTable DtTableEMA = EMABAL.GetAll();
                // All monthly SUA rows, searched by NumerodeAfiliacion for each worker.
                DataTable DtSuam = SUAMBAL.GetAll();
                DataTable DtTableStructure = EMABAL.GetOnlyStructure();

                // Result table. Each compared item is a bool Dif flag followed by the SUA and IMSS
                // values in string columns; decimals assigned to those columns are stored as their
                // text form.
                DataTable DtFinal = new DataTable();

                DtFinal.Columns.Add("NSS", typeof(string));
                DtFinal.Columns.Add("CORRECTO", typeof(bool));
                DtFinal.Columns.Add("Inconsistency", typeof(bool));
                // NUMERO holds how many SUA rows matched the worker's NSS.
                DtFinal.Columns.Add("NUMERO", typeof(string));
                // SUA and IMSS tell which sources fed the row: both true for a compared worker,
                // one of them true for single-source rows.
                DtFinal.Columns.Add("SUA", typeof(bool));
                DtFinal.Columns.Add("IMSS", typeof(bool));

                DtFinal.Columns.Add("DifNombre", typeof(bool));
                DtFinal.Columns.Add("NombreSUA", typeof(string));
                DtFinal.Columns.Add("NombreIMSS", typeof(string));

                DtFinal.Columns.Add("DifDays", typeof(bool));
                DtFinal.Columns.Add("DiasIMSS", typeof(string));
                DtFinal.Columns.Add("DiasSua", typeof(string));

                DtFinal.Columns.Add("Incapacidad", typeof(string));
                DtFinal.Columns.Add("Ausentismo", typeof(string));

                DtFinal.Columns.Add("DifSalario", typeof(bool));
                DtFinal.Columns.Add("SalarioSUA", typeof(string));
                DtFinal.Columns.Add("SalarioIMSS", typeof(string));

                DtFinal.Columns.Add("DifCoutaFija", typeof(bool));
                DtFinal.Columns.Add("CoutaFijaSUA", typeof(string));
                DtFinal.Columns.Add("CoutaFijaIMSS", typeof(string));

                DtFinal.Columns.Add("DifCoutaExcedente", typeof(bool));
                DtFinal.Columns.Add("CoutaExcedenteSUA", typeof(string));
                // IMSS splits the excedente into employer and worker parts; CoutaExcedenteSUMIMSS
                // below holds their sum, which is the figure actually compared with SUA.
                DtFinal.Columns.Add("CoutaExcedentePatronalIMSS", typeof(string));
                DtFinal.Columns.Add("CoutaExcedenteObreroIMSS", typeof(string));
                DtFinal.Columns.Add("CoutaExcedenteSUMIMSS", typeof(string));

                DtFinal.Columns.Add("DifRiesgos", typeof(bool));
                DtFinal.Columns.Add("RiesgosSUA", typeof(string));
                DtFinal.Columns.Add("RiesgosIMSS", typeof(string));

                DtFinal.Columns.Add("DifPDinero", typeof(bool));
                DtFinal.Columns.Add("PDineroSUA", typeof(string));
                DtFinal.Columns.Add("PDineroObreroIMSS", typeof(string));
                DtFinal.Columns.Add("PDineroPatronalIMSS", typeof(string));

                DtFinal.Columns.Add("DifGMedicos", typeof(bool));
                DtFinal.Columns.Add("GMedicosSUA", typeof(string));
                DtFinal.Columns.Add("GMedicosPatronalIMSS", typeof(string));
                DtFinal.Columns.Add("GMedicosObreroIMSS", typeof(string));

                DtFinal.Columns.Add("DifInvalidez", typeof(bool));
                DtFinal.Columns.Add("InvalidezSUA", typeof(string));
                DtFinal.Columns.Add("InvalidezPatronalIMSS", typeof(string));
                DtFinal.Columns.Add("InvalidezObreroIMSS", typeof(string));

                DtFinal.Columns.Add("DifGuarderias", typeof(bool));
                DtFinal.Columns.Add("GuarderiasSUA", typeof(string));
                DtFinal.Columns.Add("GuarderiasIMSS", typeof(string));

                // TOTAL holds text, either CORRECTOS or an INCORRECTO message, not a number.
                DtFinal.Columns.Add("TOTAL", typeof(string));

                // The paired comparison runs only when both the worker list and the SUA table have
                // rows. If either is empty, the result holds only the one-sided rows added further
                // down.
                if (DtTable.Rows.Count > 0 && DtSuam.Rows.Count > 0)
                {
                    int Correctos = 0;
                    bool Dif = false;

                    foreach (DataRow item in DtTable.Rows)
                    {
                        // Dif collects every mismatch for the current worker and decides CORRECTO
                        // at the end, so it must be cleared for each worker.
                        Dif = false;
                        DataRow RNew = DtFinal.NewRow();
                        // The match is exact string equality between the SUA NumerodeAfiliacion
                        // and the NSS text as stored in the worker row. The NSS is inserted into
                        // the filter expression as is; the 11-digit padding further down changes
                        // only the displayed value.
                        DataRow[] FilterSUAM = DtSuam.Select(string.Format("{0} = '{1}'", "NumerodeAfiliacion", item["NSS"].ToString()));
                        DataRow[] FilterEMA = DtTableEMA.Select(string.Format("{0} = '{1}'", "NSS", item["NSS"].ToString()));
                        // CopyToDataTable throws InvalidOperationException when it receives no
                        // rows. A worker without any movement row in the full EMA table therefore
                        // stops the whole report through the catch below.
                        DataTable DtFilterEMA = FilterEMA.CopyToDataTable();

                        // NUMERO survives only on the row of the single-match path, because the
                        // multi-match path builds new rows.
                        RNew["NUMERO"] = FilterSUAM.Length;
                        // With no SUA match the row built above is never added, so the worker is
                        // absent from this pass.
                        if (FilterSUAM.Length > 0)
                        {
                            RNew["Inconsistency"] = false;
                            //multiples incidencias
                            if (FilterSUAM.Length > 1)
                            {
                                //Multiple events
                                foreach (DataRow itemSua in FilterSUAM)
                                {
                                    // Each SUA entry gets a brand-new row, so the NUMERO and
                                    // Inconsistency values set on the earlier row do not carry
                                    // over. Only SUA columns are filled, and every Dif flag and
                                    // CORRECTO stay empty.
                                    RNew = DtFinal.NewRow();
                                    RNew["Inconsistency"] = true;
                                    RNew["SUA"] = true;
                                    RNew["IMSS"] = false;
                                    // Here the NSS comes from the SUA row, trimmed but not padded
                                    // to 11 characters.
                                    RNew["NSS"] = itemSua["NumerodeAfiliacion"].ToString().Trim();
                                    // SUA names use $ for a space and / for Ñ, so A$B/C becomes A
                                    // BÑC. The same normalization is applied wherever this method
                                    // compares or shows a SUA name.
                                    RNew["NombreSUA"] = itemSua["nombreTrabajador"].ToString().Replace("$", " ").Replace("/", "Ñ").Trim();

                                    RNew["SalarioSUA"] = itemSua["ultimosalario"].ToString().Trim();
                                    RNew["DiasSUA"] = itemSua["diasMes"].ToString().Trim();
                                    RNew["Incapacidad"] = itemSua["diasIncapacidadMes"].ToString().Trim();
                                    RNew["Ausentismo"] = itemSua["diasAusentismoMes"].ToString().Trim();
                                    RNew["GuarderiasSUA"] = itemSua["guarderiasyPrestacionesSociales"].ToString().Trim();
                                    RNew["InvalidezSUA"] = itemSua["invalidezyVida"].ToString().Trim();
                                    RNew["RiesgosSUA"] = itemSua["RiesgosdeTrabajo"].ToString().Trim();
                                    RNew["PDineroSUA"] = itemSua["prestacionesenDinero"].ToString().Trim();
                                    RNew["CoutaFijaSUA"] = itemSua["cuotaFija"].ToString().Trim();
                                    RNew["CoutaExcedenteSUA"] = itemSua["cuotaExcedente"].ToString().Trim();
                                    RNew["GMedicosSUA"] = itemSua["gastosMedicosPensionados"].ToString().Trim();

                                    DtFinal.Rows.Add(RNew);
                                }
                            }
                            //incident susceptible to comparison
                            else
                            {
                                // single event
                                DataRow ItemSUA = FilterSUAM[FilterSUAM.Length - 1];

                                // Both sources hold this worker; the row already carries
                                // Inconsistency false from the outer branch.
                                RNew["SUA"] = true;
                                RNew["IMSS"] = true;

                                // Short NSS values are left-padded with zeros to 11 characters, so
                                // 1234567890 is shown as 01234567890. Values of 11 characters or
                                // more pass through unchanged.
                                if (item["NSS"].ToString().Length == 11)
                                    RNew["NSS"] = item["NSS"].ToString();
                                else
                                    RNew["NSS"] = item["NSS"].ToString().PadLeft(11, '0');

                                // Names match only after each side is normalized (SUA: $ to space
                                // and / to Ñ; IMSS: # to Ñ) and trimmed. The comparison is exact
                                // and case-sensitive.
                                if (ItemSUA["nombreTrabajador"].ToString().Replace("$", " ").Replace("/", "Ñ").Trim() == item["nombre"].ToString().Replace("#", "Ñ").Trim())
                                {
                                    RNew["DifNombre"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifNombre"] = true;
                                }

                                // The normalized names are displayed, so the grid shows exactly
                                // the strings that were compared.
                                RNew["NombreIMSS"] = item["nombre"].ToString().Replace("#", "Ñ").Trim();
                                RNew["NombreSUA"] = ItemSUA["nombreTrabajador"].ToString().Replace("$", " ").Replace("/", "Ñ").Trim();

                                // Sums the dias column over this worker's movement rows whose
                                // tipoDelMovimiento is 1, 7, 8 or 9. Compute returns DBNull when
                                // no row passes that filter, and every IMSS sum below uses the
                                // same filter.
                                object valor = DtFilterEMA.Compute(string.Format("sum({0})", "dias"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));

                                // Defaults to 0, so the day comparison still has a number when no
                                // movement row qualified.
                                RNew["DiasIMSS"] = 0;
                                if (valor != null && valor != DBNull.Value)
                                    RNew["DiasIMSS"] = valor.ToString();

                                // SUA days come from the single SUA row; incapacidad and
                                // ausentismo are displayed but not compared.
                                RNew["DiasSUA"] = ItemSUA["diasMes"].ToString().Trim();
                                RNew["Incapacidad"] = ItemSUA["diasIncapacidadMes"].ToString().Trim();
                                RNew["Ausentismo"] = ItemSUA["diasAusentismoMes"].ToString().Trim();

                                // Both day values are held as text and converted back here. Text
                                // that is not a whole number raises FormatException, which ends
                                // the report through the catch.
                                if (Convert.ToInt32(RNew["DiasSUA"]) == Convert.ToInt32(RNew["DiasIMSS"]))
                                {
                                    RNew["DifDays"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifDays"] = true;
                                }

                                // Every amount starts at 0, so a missing IMSS sum or an
                                // unparseable SUA value compares as 0.
                                decimal SalarioIMSS = 0;
                                decimal SalarioSUA = 0;
                                decimal CoutaFijaIMSS = 0;
                                decimal CoutaFijaSUA = 0;
                                decimal CoutaExcedenteSUA = 0;
                                decimal CoutaExcedentePatronalIMSS = 0;
                                decimal CoutaExcedenteObreroIMSS = 0;
                                decimal PDineroSUA = 0;
                                decimal PDineroObreroIMSS = 0;
                                decimal PDineroPatronalIMSS = 0;
                                decimal RiesgosSUA = 0;
                                decimal RiesgosIMSS = 0;
                                decimal GMedicosSUA = 0;
                                decimal GMedicosPatronalIMSS = 0;
                                decimal GMedicosObreroIMSS = 0;
                                decimal InvalidezSUA = 0;
                                decimal InvalidezPatronalIMSS = 0;
                                decimal InvalidezObreroIMSS = 0;
                                decimal GuarderiasSUA = 0;
                                decimal GuarderiasIMSS = 0;

                                // When the text cannot be parsed, TryParse leaves 0 in the target;
                                // its boolean result is not checked.
                                decimal.TryParse(ItemSUA["ultimosalario"].ToString().Trim(), out SalarioSUA);
                                // The IMSS salary is the worker row's own salarioDiario, not a sum
                                // over movement rows.
                                decimal.TryParse(item["salarioDiario"].ToString().Trim(), out SalarioIMSS);

                                // Decimal equality ignores trailing zeros but nothing else, so
                                // 250.5 equals 250.50 while 250.50 and 250.51 differ.
                                if (SalarioIMSS == SalarioSUA)
                                {
                                    RNew["DifSalario"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifSalario"] = true;
                                }

                                // The parsed decimals are written, so a source value that failed
                                // to parse shows as 0 in the grid.
                                RNew["SalarioSUA"] = SalarioSUA;
                                RNew["SalarioIMSS"] = SalarioIMSS;

                                decimal.TryParse(ItemSUA["cuotaFija"].ToString().Trim(), out CoutaFijaSUA);
                                // IMSS cuota fija is summed over qualifying movement rows and
                                // compared with the single SUA amount.
                                valor = DtFilterEMA.Compute(string.Format("sum({0})", "cuotaFija"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));

                                if (valor != null && valor != DBNull.Value)
                                    CoutaFijaIMSS = Convert.ToDecimal(valor.ToString());

                                if (CoutaFijaIMSS == CoutaFijaSUA)
                                {
                                    RNew["DifCoutaFija"] = false;
                                }
                                else
                                {
                                    RNew["DifCoutaFija"] = true;
                                    Dif = true;
                                }

                                RNew["CoutaFijaSUA"] = CoutaFijaSUA;
                                RNew["CoutaFijaIMSS"] = CoutaFijaIMSS;

                                decimal.TryParse(ItemSUA["cuotaExcedente"].ToString().Trim(), out CoutaExcedenteSUA);

                                // The employer part and the worker part of the IMSS excedente are
                                // summed separately.
                                valor = DtFilterEMA.Compute(string.Format("sum({0})", "excedentePatronal"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));

                                if (valor != null && valor != DBNull.Value)
                                    CoutaExcedentePatronalIMSS = Convert.ToDecimal(valor.ToString());

                                valor = DtFilterEMA.Compute(string.Format("sum({0})", "excedenteObrero"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));

                                if (valor != null && valor != DBNull.Value)
                                    CoutaExcedenteObreroIMSS = Convert.ToDecimal(valor.ToString());


                                // SUA carries one excedente amount, so the two IMSS parts are
                                // added first. For example, 12.50 + 4.20 = 16.70 matches a SUA
                                // value of 16.70 and leaves DifCoutaExcedente false.
                                if (CoutaExcedentePatronalIMSS + CoutaExcedenteObreroIMSS == CoutaExcedenteSUA)
                                {
                                    RNew["DifCoutaExcedente"] = false;
                                }
                                else
                                {
                                    RNew["DifCoutaExcedente"] = true;
                                    Dif = true;
                                }

                                RNew["CoutaExcedenteSUA"] = CoutaExcedenteSUA;
                                RNew["CoutaExcedentePatronalIMSS"] = CoutaExcedentePatronalIMSS;
                                RNew["CoutaExcedenteObreroIMSS"] = CoutaExcedenteObreroIMSS;
                                // Shows the same sum that was compared above, so it can be read
                                // beside the SUA value.
                                RNew["CoutaExcedenteSUMIMSS"] = CoutaExcedenteObreroIMSS + CoutaExcedentePatronalIMSS;
                                decimal.TryParse(ItemSUA["prestacionesenDinero"].ToString().Trim(), out PDineroSUA);

                                valor = DtFilterEMA.Compute(string.Format("sum({0})", "prestacionesEnDineroPatronal"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));
                                if (valor != null && valor != DBNull.Value)
                                    PDineroPatronalIMSS = Convert.ToDecimal(valor);
                                
                                valor = DtFilterEMA.Compute(string.Format("sum({0})", "prestacionesEnDineroObrero"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));
                                
                                if (valor != null && valor != DBNull.Value)
                                    PDineroObreroIMSS = Convert.ToDecimal(valor);

                                // Same split-against-single check as the excedente: employer plus
                                // worker prestaciones en dinero must equal the one SUA amount.
                                if (PDineroPatronalIMSS + PDineroObreroIMSS == PDineroSUA)
                                {
                                    RNew["DifPDinero"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifPDinero"] = true;
                                }

                                RNew["PDineroSUA"] = PDineroSUA;
                                RNew["PDineroObreroIMSS"] = PDineroObreroIMSS;
                                RNew["PDineroPatronalIMSS"] = PDineroPatronalIMSS;
                                
                                decimal.TryParse(ItemSUA["RiesgosdeTrabajo"].ToString().Trim(), out RiesgosSUA);
                                // The worker row's RiesgosDeTrabajo is parsed first but stays in
                                // effect only when the sum below is DBNull; any qualifying
                                // movement row replaces it with the summed value.
                                decimal.TryParse(item["RiesgosDeTrabajo"].ToString().Trim(), out RiesgosIMSS);
                                
                                valor = DtFilterEMA.Compute(string.Format("sum({0})", "RiesgosDeTrabajo"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));
                                
                                if (valor != null && valor != DBNull.Value)
                                    RiesgosIMSS = Convert.ToDecimal(valor);

                                // Riesgos de trabajo is compared as one amount on each side, not
                                // as an employer-plus-worker sum.
                                if (RiesgosIMSS == RiesgosSUA)
                                {
                                    RNew["DifRiesgos"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifRiesgos"] = true;
                                }

                                RNew["RiesgosIMSS"] = RiesgosIMSS;
                                RNew["RiesgosSUA"] = RiesgosSUA;

                                decimal.TryParse(ItemSUA["gastosMedicosPensionados"].ToString().Trim(), out GMedicosSUA);
                                
                                valor = DtFilterEMA.Compute(string.Format("sum({0})", "GastosMedicosYPensionadosPatronal"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));
                                
                                if (valor != null && valor != DBNull.Value)
                                    GMedicosPatronalIMSS = Convert.ToDecimal(valor);
                                
                                valor = DtFilterEMA.Compute(string.Format("sum({0})", "GastosMedicosYPensionadosObrero"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));
                                
                                if (valor != null && valor != DBNull.Value)
                                    GMedicosObreroIMSS = Convert.ToDecimal(valor);

                                // Gastos médicos: employer plus worker sums from the movement rows
                                // must equal the single SUA amount.
                                if (GMedicosPatronalIMSS + GMedicosObreroIMSS == GMedicosSUA)
                                {
                                    RNew["DifGMedicos"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifGMedicos"] = true;
                                }

                                RNew["GMedicosSUA"] = GMedicosSUA;
                                RNew["GMedicosPatronalIMSS"] = GMedicosPatronalIMSS;
                                RNew["GMedicosObreroIMSS"] = GMedicosObreroIMSS;
                                
                                decimal.TryParse(ItemSUA["invalidezyVida"].ToString().Trim(), out InvalidezSUA);
                                valor = DtFilterEMA.Compute(string.Format("sum({0})", "InvalidezYVidaPatronal"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));
                                
                                if (valor != null && valor != DBNull.Value)
                                    InvalidezPatronalIMSS = Convert.ToDecimal(valor);
                                
                                valor = DtFilterEMA.Compute(string.Format("sum({0})", "InvalidezyVidaObrero"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));
                                
                                if (valor != null && valor != DBNull.Value)
                                    InvalidezObreroIMSS = Convert.ToDecimal(valor);

                                // Invalidez y vida uses the same two-part sum against one SUA
                                // value.
                                if (InvalidezPatronalIMSS + InvalidezObreroIMSS == InvalidezSUA)
                                {
                                    RNew["DifInvalidez"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifInvalidez"] = true;
                                }

                                RNew["InvalidezSUA"] = InvalidezSUA;
                                RNew["InvalidezPatronalIMSS"] = InvalidezPatronalIMSS;
                                RNew["InvalidezObreroIMSS"] = InvalidezObreroIMSS;
                                
                                decimal.TryParse(ItemSUA["guarderiasyPrestacionesSociales"].ToString().Trim(), out GuarderiasSUA);
                                
                                valor = DtFilterEMA.Compute(string.Format("sum({0})", "GuarderiasyPrestacionesSociales"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));
                                
                                if (valor != null && valor != DBNull.Value)
                                    GuarderiasIMSS = Convert.ToDecimal(valor);

                                // Guarderías is compared directly: one IMSS sum against one SUA
                                // value.
                                if (GuarderiasIMSS == GuarderiasSUA)
                                {
                                    RNew["DifGuarderias"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifGuarderias"] = true;
                                }

                                RNew["GuarderiasIMSS"] = GuarderiasIMSS;
                                RNew["GuarderiasSUA"] = GuarderiasSUA;

                                decimal TOTALIMSS = 0;
                                // The IMSS total is the Total column summed over qualifying
                                // movement rows.
                                valor = DtFilterEMA.Compute(string.Format("sum({0})", "Total"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));
                                
                                if (valor != null && valor != DBNull.Value)
                                    TOTALIMSS = Convert.ToDecimal(valor);

                                // The SUA total is rebuilt from the seven SUA parts parsed above.
                                // For example, 100 + 20 + 15 + 10 + 30 + 25 + 5 = 205 must equal
                                // TOTALIMSS exactly for CORRECTOS.
                                if (TOTALIMSS == CoutaFijaSUA + CoutaExcedenteSUA + PDineroSUA + GMedicosSUA + RiesgosSUA + InvalidezSUA + GuarderiasSUA)
                                {
                                    RNew["TOTAL"] = "CORRECTOS";
                                }
                                else
                                {
                                    Dif = true;
                                    // The message text pairs the worker row's Total column with
                                    // the rebuilt SUA total.
                                    RNew["TOTAL"] = string.Format("INCORRECTO: EM EL IMSS '{0}' VS '{1}'", item["Total"].ToString().Trim(), CoutaFijaSUA + CoutaExcedenteSUA + PDineroSUA + GMedicosSUA + RiesgosSUA + InvalidezSUA + GuarderiasSUA);
                                }

                                Correctos++;

                                // CORRECTO starts true and turns false when any check above set
                                // Dif. A single mismatch in name, days, salary, any contribution
                                // or the total therefore marks the whole row.
                                RNew["CORRECTO"] = true;
                                
                                if (Dif)
                                {
                                    RNew["CORRECTO"] = false;
                                }

                                DtFinal.Rows.Add(RNew);
                            }
                        }
                    }
                }


                // Workers on the IMSS side only, as returned by GetOnlyEma. They are appended
                // without comparison, so their Dif flags and CORRECTO stay empty.
                DataTable DtEMAExtra = EMABAL.GetOnlyEma();

                if (DtEMAExtra.Rows.Count > 0)
                {
                    if (DtEMAExtra.Rows.Count > 0)
                    {
                        foreach (DataRow item in DtEMAExtra.Rows)
                        {
                            DataRow RNew = DtFinal.NewRow();

                            RNew["SUA"] = false;
                            RNew["IMSS"] = true;
                            // In these rows # becomes Ñ in the NSS, while the name is only
                            // trimmed, the reverse of the paired path above.
                            RNew["NSS"] = item["NSS"].ToString().Replace("#", "Ñ").Trim();
                            RNew["NombreIMSS"] = item["nombre"].ToString().Trim();
                            // Values are copied as text straight from the row; they are neither
                            // summed across movements nor filtered by movement type.
                            RNew["SalarioIMSS"] = item["salarioDiario"].ToString().Trim();
                            RNew["GMedicosPatronalIMSS"] = item["GastosMedicosYPensionadosPatronal"].ToString().Trim();
                            RNew["GMedicosObreroIMSS"] = item["GastosMedicosYPensionadosObrero"].ToString().Trim();
                            RNew["InvalidezPatronalIMSS"] = item["InvalidezYVidaPatronal"].ToString().Trim();
                            RNew["InvalidezObreroIMSS"] = item["InvalidezyVidaObrero"].ToString().Trim();
                            RNew["RiesgosIMSS"] = item["RiesgosDeTrabajo"].ToString().Trim();
                            RNew["PDineroObreroIMSS"] = item["prestacionesEnDineroObrero"].ToString().Trim();
                            RNew["PDineroPatronalIMSS"] = item["prestacionesEnDineroPatronal"].ToString().Trim();
                            RNew["CoutaFijaIMSS"] = item["cuotaFija"].ToString().Trim();
                            RNew["CoutaExcedentePatronalIMSS"] = item["excedentePatronal"].ToString().Trim();
                            RNew["CoutaExcedenteObreroIMSS"] = item["excedenteObrero"].ToString().Trim();

                            DtFinal.Rows.Add(RNew);
                        }
                    }
                }

                // Workers on the SUA side only, as returned by GetOnlySUAM, appended with SUA
                // columns alone.
                DataTable DtSUAMExtra = SUAMBAL.GetOnlySUAM();

                if (DtSUAMExtra.Rows.Count > 0)
                {
                    if (DtSUAMExtra.Rows.Count > 0)
                    {
                        foreach (DataRow item in DtSUAMExtra.Rows)
                        {
                            DataRow RNew = DtFinal.NewRow();

                            RNew["SUA"] = true;
                            RNew["IMSS"] = false;
                            RNew["NSS"] = item["NumerodeAfiliacion"].ToString().Trim();

                            // Same $ and / normalization as the paired path, so SUA names look
                            // alike everywhere in this report.
                            RNew["NombreSUA"] = item["nombreTrabajador"].ToString().Replace("$", " ").Replace("/", "Ñ").Trim();

                            RNew["SalarioSUA"] = item["ultimosalario"].ToString().Trim();
                            RNew["DiasSUA"] = item["diasMes"].ToString().Trim();
                            RNew["Incapacidad"] = item["diasIncapacidadMes"].ToString().Trim();
                            RNew["Ausentismo"] = item["diasAusentismoMes"].ToString().Trim();
                            RNew["GuarderiasSUA"] = item["guarderiasyPrestacionesSociales"].ToString().Trim();
                            RNew["InvalidezSUA"] = item["invalidezyVida"].ToString().Trim();
                            RNew["RiesgosSUA"] = item["RiesgosdeTrabajo"].ToString().Trim();
                            RNew["PDineroSUA"] = item["prestacionesenDinero"].ToString().Trim();
                            RNew["CoutaFijaSUA"] = item["cuotaFija"].ToString().Trim();
                            RNew["CoutaExcedenteSUA"] = item["cuotaExcedente"].ToString().Trim();
                            RNew["GMedicosSUA"] = item["gastosMedicosPensionados"].ToString().Trim();

                            DtFinal.Rows.Add(RNew);
                        }
                    }
                }


                // Three events fire in order: NOWAITGRID, then LOADONGRIDMONTHLY carrying the
                // finished table, then FINALLY. They fire only after the whole table is built, and
                // an exception anywhere above skips all three.
                CallBack.FireEvent(new CLS_BackgroundResponseInfo() { StepCustom = "NOWAITGRID" });
                CallBack.FireEvent(new CLS_BackgroundResponseInfo() { StepCustom = "LOADONGRIDMONTHLY", TableValue = DtFinal });
                CallBack.FireEvent(new CLS_BackgroundResponseInfo() { StepCustom = "FINALLY" });
            }
            catch (Exception ex)
            {
                // Only the original message is kept, prefixed with GetDataMonthly:, so the inner
                // exception and its type are not preserved.
                throw new Exception(string.Format("GetDataMonthly:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Per worker, compares days, salary, cesantía y vejez (employer and worker), aportación
        /// patronal, Infonavit subtotal, credit number and amortización, and adds CIN totals when
        /// present. One-sided rows from GetOnlyEBA and GetOnlySUAB follow, and the grid goes out
        /// through CallBack without a FINALLY event.
        /// </summary>
        public void GetDataBiMonthly(CLS_BackgroundCallBack CallBack)
        {
            try
            {
                // New data-access instances are created on every call and stored in the fields, so
                // a later GetDate with Type other than 1 uses the instance from the latest run.
                EBABAL = new CLS_EBA_BAL();
                SUABBAL = new CLS_SUAB_BAL();
                CLS_CIN_BAL CINBAL = new CLS_CIN_BAL();

                DataTable DtTable = EBABAL.GetAllOnly();
                DataTable DtTableEBA = EBABAL.GetAll();
                DataTable DtSuab = SUABBAL.GetAll();
                // A worker may have no CIN rows; CIN data feeds only TotalCIN and DifTotalCIN.
                DataTable DtCIN = CINBAL.GetAll();

                DataTable DtFinal = new DataTable();

                // Result table. Several Dif columns here are typed string, so the true or false
                // assigned to them is stored as the text True or False; DifDays, DifInfornavit,
                // DifNC and DifA are bool.
                DtFinal.Columns.Add("CORRECTO", typeof(bool));
                DtFinal.Columns.Add("NSS", typeof(string));
                DtFinal.Columns.Add("Inconsistency", typeof(bool));
                DtFinal.Columns.Add("NUMERO", typeof(string));

                DtFinal.Columns.Add("SUA", typeof(bool));
                DtFinal.Columns.Add("IMSS", typeof(bool));

                DtFinal.Columns.Add("DifDays", typeof(bool));
                DtFinal.Columns.Add("DiasIMSS", typeof(string));
                DtFinal.Columns.Add("DiasSUA", typeof(string));
                DtFinal.Columns.Add("Incapacidad", typeof(string));
                DtFinal.Columns.Add("Ausentismo", typeof(string));

                DtFinal.Columns.Add("DifNombre", typeof(string));
                DtFinal.Columns.Add("NombreSUA", typeof(string));
                DtFinal.Columns.Add("NombreIMSS", typeof(string));

                DtFinal.Columns.Add("DifSalario", typeof(string));
                DtFinal.Columns.Add("SalarioSUA", typeof(string));
                DtFinal.Columns.Add("SalarioIMSS", typeof(string));

                DtFinal.Columns.Add("DifCPatronal", typeof(string));
                DtFinal.Columns.Add("CPatronalSUA", typeof(string));
                DtFinal.Columns.Add("CPatronalIMSS", typeof(string));

                DtFinal.Columns.Add("DifCObrero", typeof(string));
                DtFinal.Columns.Add("CObreroIMSS", typeof(string));
                DtFinal.Columns.Add("CObreroSUA", typeof(string));

                DtFinal.Columns.Add("DifAPatronal", typeof(string));
                DtFinal.Columns.Add("APatronalIMSS", typeof(string));
                DtFinal.Columns.Add("APatronalSUA", typeof(string));

                DtFinal.Columns.Add("DifInfornavit", typeof(bool));
                DtFinal.Columns.Add("InfonavitIMSS", typeof(string));
                DtFinal.Columns.Add("InfonavitSUA", typeof(string));
                // TotalDif holds the IMSS Infonavit subtotal minus the SUA aportación plus
                // amortización.
                DtFinal.Columns.Add("TotalDif", typeof(string));

                DtFinal.Columns.Add("CreditoInfo", typeof(string));
                DtFinal.Columns.Add("AjusteCIN", typeof(string));
                DtFinal.Columns.Add("TotalCIN", typeof(string));
                DtFinal.Columns.Add("DifTotalCIN", typeof(string));

                // Discount type and value are copied from the worker row for display only.
                DtFinal.Columns.Add("tipodescuento", typeof(string));
                DtFinal.Columns.Add("valordescuento", typeof(string));

                DtFinal.Columns.Add("DifNC", typeof(bool));
                DtFinal.Columns.Add("NumCreIMSS", typeof(string));
                DtFinal.Columns.Add("NumCreSUA", typeof(string));

                DtFinal.Columns.Add("DifA", typeof(bool));
                DtFinal.Columns.Add("AmortizacionIMSS", typeof(string));
                DtFinal.Columns.Add("AmortizacionSUA", typeof(string));


                // Declared once for the whole method and reset for each worker inside the loop.
                bool Dif = false;

                if (DtTable.Rows.Count > 0 && DtSuab.Rows.Count > 0)
                {
                    int Correctos = 0;

                    foreach (DataRow item in DtTable.Rows)
                    {
                        Dif = false;
                        DataRow RNew = DtFinal.NewRow();
                        // Exact NSS text match, as in the monthly report; CIN rows are matched on
                        // their NSS column the same way.
                        DataRow[] FilterSUAB = DtSuab.Select(string.Format("{0} = '{1}'", "NumerodeAfiliacion", item["NSS"].ToString()));
                        DataRow[] FilterEBA = DtTableEBA.Select(string.Format("{0} = '{1}'", "NSS", item["NSS"].ToString()));
                        DataRow[] FilterCIN = DtCIN.Select(string.Format("{0} = '{1}'", "NSS", item["NSS"].ToString()));
                        RNew["NUMERO"] = FilterSUAB.Length;

                        // Throws when the worker has no EBA movement row, which ends the report
                        // through the catch.
                        DataTable DtFilterEBA = FilterEBA.CopyToDataTable();
                        // Stays null unless CIN rows exist, and is read only under the same
                        // FilterCIN.Length > 0 test further down.
                        DataTable DtFilterCIN = null;

                        if (FilterCIN.Length > 0)
                        {
                            DtFilterCIN = FilterCIN.CopyToDataTable();
                        }

                        if (FilterSUAB.Length > 0)
                        {
                            // Last matching SUA row; in the single-match path below it is the only
                            // one.
                            DataRow ItemSUA = FilterSUAB[FilterSUAB.Length - 1];

                            //multiples incidencias
                            if (FilterSUAB.Length > 1)
                            {
                                // Each SUA entry gets a fresh row, so NUMERO set above does not
                                // carry over.
                                foreach (DataRow itemSua in FilterSUAB)
                                {
                                    RNew = DtFinal.NewRow();
                                    RNew["Inconsistency"] = true;
                                    RNew["SUA"] = true;
                                    RNew["IMSS"] = false;

                                    // Only SUA columns are filled; NUMERO, CORRECTO and every Dif
                                    // flag stay empty on these rows.
                                    RNew["DiasSUA"] = itemSua["diasBimestre"].ToString().Trim();
                                    RNew["Incapacidad"] = itemSua["diasIncapacidadBimestre"].ToString().Trim();
                                    RNew["Ausentismo"] = itemSua["diasAusentismoBimestre"].ToString().Trim();

                                    RNew["NSS"] = itemSua["NumerodeAfiliacion"].ToString().Trim();
                                    RNew["NombreSUA"] = itemSua["nombreTrabajador"].ToString().Trim();

                                    RNew["SalarioSUA"] = itemSua["ultimosalario"].ToString().Trim();

                                    RNew["CPatronalSUA"] = itemSua["cesantiayVejezPatronal"].ToString().Trim();
                                    RNew["APatronalSUA"] = itemSua["aportacionPatronal"].ToString().Trim();
                                    RNew["CObreroSUA"] = itemSua["cesantiayVejezObrera"].ToString().Trim();
                                    // InfonavitSUA is filled from aportacionPatronal, the same
                                    // column as APatronalSUA.
                                    RNew["InfonavitSUA"] = itemSua["aportacionPatronal"].ToString().Trim();

                                    DtFinal.Rows.Add(RNew);
                                }
                            }
                            //incident susceptible to comparison
                            else
                            {
                                // single event
                                string NombreEBA_ = item["nombre"].ToString().Replace("#", "Ñ").Trim();
                                // NombreEBA_ uses the IMSS normalization (# to Ñ); this line
                                // applies the SUA one ($ to space, / to Ñ).
                                string NombreSUA_ = ItemSUA["nombreTrabajador"].ToString().Replace("$", " ").Replace("/", "Ñ").Trim();
                                string SUANSS_ = item["NSS"].ToString().Trim();

                                // Unlike the monthly path, Inconsistency here comes from the data:
                                // it is true when the normalized names or the trimmed NSS values
                                // differ. It does not touch Dif or CORRECTO.
                                if (NombreEBA_ == NombreSUA_ && SUANSS_ == ItemSUA["NumerodeAfiliacion"].ToString().Trim())
                                {
                                    RNew["Inconsistency"] = false;
                                }
                                else
                                {
                                    RNew["Inconsistency"] = true;
                                }

                                RNew["SUA"] = true;
                                RNew["IMSS"] = true;

                                if (item["NSS"].ToString().Length == 11)
                                    RNew["NSS"] = item["NSS"].ToString();
                                else
                                    RNew["NSS"] = item["NSS"].ToString().PadLeft(11, '0');

                                // The same name test again, this time feeding DifNombre and Dif.
                                if (ItemSUA["nombreTrabajador"].ToString().Replace("$", " ").Replace("/", "Ñ").Trim() == item["nombre"].ToString().Replace("#", "Ñ").Trim())
                                {
                                    RNew["DifNombre"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifNombre"] = true;
                                }

                                RNew["NombreIMSS"] = item["nombre"].ToString().Replace("#", "Ñ").Trim();
                                RNew["NombreSUA"] = ItemSUA["nombreTrabajador"].ToString().Replace("$", " ").Replace("/", "Ñ").Trim();

                                // The bimonthly day sum filters by movement type 1, 7, 8 and 9,
                                // like every amount sum below.
                                object valor = DtFilterEBA.Compute(string.Format("sum({0})", "dias"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));

                                // Defaults to 0 when no movement row qualifies.
                                RNew["DiasIMSS"] = 0;
                                if (valor != null && valor != DBNull.Value)
                                    RNew["DiasIMSS"] = valor.ToString();

                                RNew["DiasSUA"] = ItemSUA["diasBimestre"].ToString().Trim();
                                RNew["Incapacidad"] = ItemSUA["diasIncapacidadBimestre"].ToString().Trim();
                                RNew["Ausentismo"] = ItemSUA["diasAusentismoBimestre"].ToString().Trim();

                                // A non-integer text in either day value throws and ends the
                                // report.
                                if (Convert.ToInt32(RNew["DiasSUA"]) == Convert.ToInt32(RNew["DiasIMSS"]))
                                {
                                    RNew["DifDays"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifDays"] = true;
                                }

                                decimal SalarioIMSS = 0;
                                decimal SalarioSUA = 0;

                                decimal CPatronalIMSS = 0;
                                decimal CPatronalSUA = 0;

                                decimal CObreroIMSS = 0;
                                decimal CObreroSUA = 0;

                                decimal APatronalIMSS = 0;
                                decimal APatronalSUA = 0;

                                decimal InfonavitSUA = 0;
                                decimal AmortizacionSUA = 0;

                                decimal SubtotalInfonavit = 0;

                                decimal TotalCIN = 0;

                                // Both salaries are parsed for the comparison only; the grid
                                // receives the original trimmed text further down.
                                decimal.TryParse(ItemSUA["ultimosalario"].ToString().Trim(), out SalarioSUA);
                                decimal.TryParse(item["salarioDiario"].ToString().Trim(), out SalarioIMSS);

                                if (SalarioIMSS == SalarioSUA)
                                {
                                    RNew["DifSalario"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifSalario"] = true;
                                }

                                // Raw text is displayed, so a value that TryParse could not read
                                // still shows as written even though it compared as 0.
                                RNew["SalarioSUA"] = ItemSUA["ultimosalario"].ToString().Trim();
                                RNew["SalarioIMSS"] = item["salarioDiario"].ToString().Trim();


                                decimal.TryParse(ItemSUA["cesantiayVejezPatronal"].ToString().Trim(), out CPatronalSUA);

                                // Employer cesantía y vejez, summed over qualifying movement rows
                                // and compared directly with the SUA patronal amount.
                                valor = DtFilterEBA.Compute(string.Format("sum({0})", "cesantiaenEdadAvanzadayVejezPatronal"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));

                                if (valor != null && valor != DBNull.Value)
                                    CPatronalIMSS = Convert.ToDecimal(valor.ToString());

                                if (CPatronalIMSS == CPatronalSUA)
                                {
                                    RNew["DifCPatronal"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifCPatronal"] = true;
                                }

                                RNew["CPatronalIMSS"] = CPatronalIMSS;
                                RNew["CPatronalSUA"] = CPatronalSUA;

                                decimal.TryParse(ItemSUA["cesantiayVejezObrera"].ToString().Trim(), out CObreroSUA);

                                // Worker cesantía y vejez, compared directly with the SUA obrera
                                // amount.
                                valor = DtFilterEBA.Compute(string.Format("sum({0})", "cesantiaenEdadAvanzadayVejezObrero"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));

                                if (valor != null && valor != DBNull.Value)
                                    CObreroIMSS = Convert.ToDecimal(valor.ToString());

                                if (CObreroIMSS == CObreroSUA)
                                {
                                    RNew["DifCObrero"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifCObrero"] = true;
                                }

                                RNew["CObreroIMSS"] = CObreroIMSS;
                                RNew["CObreroSUA"] = CObreroSUA;

                                decimal.TryParse(ItemSUA["aportacionPatronal"].ToString().Trim(), out APatronalSUA);

                                valor = DtFilterEBA.Compute(string.Format("sum({0})", "AportacionPatronal"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));

                                if (valor != null && valor != DBNull.Value)
                                    APatronalIMSS = Convert.ToDecimal(valor.ToString());

                                // A mismatch here sets DifAPatronal but not Dif, so it leaves
                                // CORRECTO unchanged.
                                if (APatronalIMSS == APatronalSUA)
                                {
                                    RNew["DifAPatronal"] = false;
                                }
                                else
                                {
                                    RNew["DifAPatronal"] = true;
                                }

                                RNew["APatronalIMSS"] = APatronalIMSS;
                                RNew["APatronalSUA"] = APatronalSUA;

                                // The SUA Infonavit figure is parsed from aportacionPatronal and
                                // has amortización added to it before the comparison with the IMSS
                                // subtotal.
                                decimal.TryParse(ItemSUA["aportacionPatronal"].ToString().Trim(), out InfonavitSUA);
                                decimal.TryParse(ItemSUA["amortizacion"].ToString().Trim(), out AmortizacionSUA);

                                valor = DtFilterEBA.Compute(string.Format("sum({0})", "subtotalInfonavit"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));

                                if (valor != null && valor != DBNull.Value)
                                    SubtotalInfonavit = Convert.ToDecimal(valor.ToString());

                                // Example: a subtotal of 500 against aportación 300 plus
                                // amortización 150 = 450 gives DifInfornavit true and a TotalDif
                                // of 50 below.
                                if (SubtotalInfonavit == InfonavitSUA + AmortizacionSUA)
                                {
                                    RNew["DifInfornavit"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifInfornavit"] = true;
                                }

                                RNew["InfonavitIMSS"] = SubtotalInfonavit;
                                RNew["InfonavitSUA"] = InfonavitSUA + AmortizacionSUA;
                                // Positive when the IMSS figure is higher, negative when the SUA
                                // figure is higher.
                                RNew["TotalDif"] = SubtotalInfonavit - (InfonavitSUA + AmortizacionSUA);


                                // When both credit numbers are blank, the pair counts as equal and
                                // NumCreIMSS and NumCreSUA stay empty; otherwise both are padded
                                // and compared.
                                if (string.IsNullOrWhiteSpace(item["numerodeCredito"].ToString().Trim()) && string.IsNullOrWhiteSpace(ItemSUA["numerodeCredito"].ToString().Trim()))
                                {
                                    RNew["DifNC"] = false;
                                }
                                else
                                {
                                    // NumCreIMSS is filled from the SUA row and NumCreSUA from the
                                    // worker row. Each is trimmed and left-padded to 11
                                    // characters, so 12345 becomes 00000012345 and a blank side
                                    // becomes 00000000000.
                                    if (ItemSUA["numerodeCredito"].ToString().Trim().Length == 11) RNew["NumCreIMSS"] = ItemSUA["numerodeCredito"].ToString().Trim(); else RNew["NumCreIMSS"] = ItemSUA["numerodeCredito"].ToString().Trim().PadLeft(11, '0');
                                    if (item["numerodeCredito"].ToString().Trim().Length == 11) RNew["NumCreSUA"] = item["numerodeCredito"].ToString().Trim(); else RNew["NumCreSUA"] = item["numerodeCredito"].ToString().Trim().PadLeft(11, '0');

                                    // A credit number present on only one side is compared against
                                    // the 00000000000 produced for the blank side.
                                    if (RNew["NumCreSUA"].ToString().Trim().Equals(RNew["NumCreIMSS"].ToString().Trim()))
                                    {
                                        RNew["DifNC"] = false;
                                    }
                                    else
                                    {
                                        Dif = true;
                                        RNew["DifNC"] = true;
                                    }
                                }

                                // Discount data is copied from the worker row for display and is
                                // not compared.
                                RNew["tipodescuento"] = item["tipodeDescuento"].ToString().Trim();
                                RNew["valordescuento"] = item["valordeDescuento"].ToString().Trim();

                                decimal AmortizacionIMSS = 0;

                                // IMSS amortización is summed over qualifying movement rows and
                                // compared with the SUA amortización parsed earlier.
                                valor = DtFilterEBA.Compute(string.Format("sum({0})", "amortizacion"), string.Format("{0} = '{1}' AND {2} IN (1,7,8,9)", "NSS", item["NSS"].ToString(), "tipoDelMovimiento"));

                                if (valor != null && valor != DBNull.Value)
                                    AmortizacionIMSS = Convert.ToDecimal(valor.ToString());

                                if (AmortizacionIMSS == AmortizacionSUA)
                                {
                                    RNew["DifA"] = false;
                                }
                                else
                                {
                                    Dif = true;
                                    RNew["DifA"] = true;
                                }

                                RNew["AmortizacionIMSS"] = AmortizacionIMSS;
                                RNew["AmortizacionSUA"] = AmortizacionSUA;

                                Correctos++;

                                // CORRECTO starts true here. The CIN block below does not touch
                                // Dif, so only the earlier checks can turn it false.
                                RNew["CORRECTO"] = true;

                                if (FilterCIN.Length > 0)
                                {
                                    // Sums the CIN Total column for this NSS, without the
                                    // movement-type filter used for the EBA sums.
                                    valor = DtFilterCIN.Compute(string.Format("sum({0})", "Total"), string.Format("{0} = '{1}'", "NSS", item["NSS"].ToString()));

                                    if (valor != null && valor != DBNull.Value)
                                        TotalCIN = Convert.ToDecimal(valor.ToString());

                                    RNew["TotalCIN"] = TotalCIN;
                                    // Example: a CIN total of 180 against a SUA amortización of
                                    // 150 gives a DifTotalCIN of 30. Workers without CIN rows
                                    // leave both columns empty.
                                    RNew["DifTotalCIN"] = TotalCIN - (AmortizacionSUA);
                                }

                                if (Dif)
                                {
                                    RNew["CORRECTO"] = false;
                                }

                                // The row is added only in the single-match path; workers with no
                                // SUA match are left out of this pass.
                                DtFinal.Rows.Add(RNew);
                            }
                        }
                    }
                }


                // Workers on the IMSS side only, from GetOnlyEBA, appended without comparison.
                DataTable DtEBAExtra = EBABAL.GetOnlyEBA();

                if (DtEBAExtra.Rows.Count > 0)
                {
                    foreach (DataRow item in DtEBAExtra.Rows)
                    {
                        DataRow RNew = DtFinal.NewRow();

                        RNew["SUA"] = false;
                        RNew["IMSS"] = true;
                        // The NSS is neither trimmed nor padded here.
                        RNew["NSS"] = item["NSS"].ToString();
                        RNew["NombreIMSS"] = item["nombre"].ToString().Trim();
                        RNew["SalarioIMSS"] = item["salarioDiario"].ToString().Trim();
                        RNew["CPatronalIMSS"] = item["cesantiaenEdadAvanzadayVejezPatronal"].ToString().Trim();
                        RNew["APatronalIMSS"] = item["AportacionPatronal"].ToString().Trim();
                        RNew["CObreroIMSS"] = item["cesantiaenEdadAvanzadayVejezObrero"].ToString().Trim();
                        // Days come straight from the row; they are not summed or filtered by
                        // movement type.
                        RNew["DiasIMSS"] = item["dias"].ToString().Trim();
                        RNew["InfonavitIMSS"] = item["subtotalInfonavit"].ToString().Trim();
                        RNew["tipodescuento"] = item["tipodeDescuento"].ToString().Trim();
                        RNew["valordescuento"] = item["valordeDescuento"].ToString().Trim();

                        // As in the paired path, the worker-side credit number goes into
                        // NumCreSUA, padded to 11 characters; a blank value becomes eleven zeros.
                        if (item["numerodeCredito"].ToString().Trim().Length == 11) RNew["NumCreSUA"] = item["numerodeCredito"].ToString().Trim(); else RNew["NumCreSUA"] = item["numerodeCredito"].ToString().Trim().PadLeft(11, '0');

                        DtFinal.Rows.Add(RNew);
                    }
                }

                // Workers on the SUA side only, from GetOnlySUAB; SUABBAL was created at the top
                // of this method.
                DataTable DtSUABExtra = SUABBAL.GetOnlySUAB();

                if (DtSUABExtra.Rows.Count > 0)
                {
                    foreach (DataRow item in DtSUABExtra.Rows)
                    {
                        DataRow RNew = DtFinal.NewRow();

                        RNew["SUA"] = true;
                        RNew["IMSS"] = false;

                        RNew["DiasSUA"] = item["diasBimestre"].ToString().Trim();
                        RNew["Incapacidad"] = item["diasIncapacidadBimestre"].ToString().Trim();
                        RNew["Ausentismo"] = item["diasAusentismoBimestre"].ToString().Trim();

                        RNew["NSS"] = item["NumerodeAfiliacion"].ToString().Trim();
                        // The SUA name is only trimmed here, without the $ and / replacement used
                        // in the paired path.
                        RNew["NombreSUA"] = item["nombreTrabajador"].ToString().Trim();

                        RNew["SalarioSUA"] = item["ultimosalario"].ToString().Trim();

                        RNew["CPatronalSUA"] = item["cesantiayVejezPatronal"].ToString().Trim();
                        RNew["APatronalSUA"] = item["aportacionPatronal"].ToString().Trim();
                        RNew["CObreroSUA"] = item["cesantiayVejezObrera"].ToString().Trim();
                        // InfonavitSUA again mirrors aportacionPatronal, with no amortización
                        // added.
                        RNew["InfonavitSUA"] = item["aportacionPatronal"].ToString().Trim();

                        // As in the paired path, the SUA-side credit number goes into NumCreIMSS.
                        if (item["numerodeCredito"].ToString().Trim().Length == 11) RNew["NumCreIMSS"] = item["numerodeCredito"].ToString().Trim(); else RNew["NumCreIMSS"] = item["numerodeCredito"].ToString().Trim().PadLeft(11, '0');

                        DtFinal.Rows.Add(RNew);
                    }
                }

                // Two events, NOWAITGRID and then LOADONGRIDBIMONTHLY with the table; no FINALLY
                // event follows, unlike the monthly report.
                CallBack.FireEvent(new CLS_BackgroundResponseInfo() { StepCustom = "NOWAITGRID" });
                CallBack.FireEvent(new CLS_BackgroundResponseInfo() { StepCustom = "LOADONGRIDBIMONTHLY", TableValue = DtFinal });
            }
            catch (Exception ex)
            {
                // Only the original message survives, prefixed with GetDataBiMonthly:.
                throw new Exception(string.Format("GetDataBiMonthly:{0}", ex.Message));
            }
        }


        /// <summary>
        /// Returns the date table from the monthly source when Type is 1 and from the bimonthly
        /// source for any other value, including 0 or a negative number.
        /// </summary>
        public DataTable GetDate(int Type)
        {
            try
            {
                if (Type == 1)
                    return EMABAL.GetDate();
                else
                    return EBABAL.GetDate();
            }
            catch (Exception ex)
            {
                // Wraps the failure with a GetDate: prefix, keeping only the original message.
                throw new Exception(string.Format("GetDate:{0}", ex.Message));
            }
        }
    }
}
