SELECT E.CVE_ENC, E.NumerodeFolio, E.NumerodeLote, E.RFCPatron, E.RegistroPatrona, E.Razonsocial, E.FechaLote,
       E.seriecertificad, E.HuellaDigital, E.archivoImportado, E.SelloDigital,
       E.bajasimss, E.modifimss, E.reingimss, E.totalimss, E.bajasope, E.modifope, E.reingope, E.totalope,
       D.TipoMovimiento, D.NSS, D.NombreAsegurado, D.SalarioBase, D.EXT, D.UMF, D.TipoSalario, D.FechaMovimiento,
       D.TipoTrabaajador, D.CBaja
FROM <dbENC> AS E
INNER JOIN <dbDET> AS D ON D.CVE_ENC = E.CVE_ENC
WHERE E.NUM_DOC > 0 AND E.CVE_ENC = @IDDET
