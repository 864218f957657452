''' <summary>
''' Campo base de un book al que corresponde un campo de plantilla (CLS_Template_Fields.BaseField,
''' dbDOC_GRL.CMPBASE): la clave y la descripción del documento, que usan las ayudas (F4).
''' </summary>
Public Enum eBookBaseFields
    Ninguno = 0
    Cla = 1
    Desc = 2
End Enum
