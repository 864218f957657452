Namespace DataLayer

    ''' <summary>
    ''' Enumeraciones de la capa de datos de los books.
    ''' </summary>
    Public Module ModEnums

        ''' <summary>
        ''' Tipo de un campo de book. Decide cómo se convierte el valor antes de guardarlo
        ''' (texto, número, fecha, clave...) y el tipo de columna que se crea en dbENC/dbDET.
        ''' </summary>
        Public Enum FieldType
            Text = 0
            Memo = 1
            Name = 2
            Numeric = 10
            [Integer] = 11
            [Decimal] = 12
            Currency = 13
            [Date] = 20
            DateTime = 21
            Key = 30
            Id = 31
            Catalog = 32
            [Boolean] = 40
            Formula = 50
        End Enum

    End Module

End Namespace
