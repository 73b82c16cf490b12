''' <summary>
''' Names the tab-separated columns of an error export row by position. ExcelFieldCount matches the
''' fourteen ExcelField members, and the file loader keeps only rows with exactly that many fields.
''' </summary>
Public Module bEnum
    Public Const ExcelFieldCount As Integer = 14
    Public Enum ExcelField
        RecordNumber
        CaseNumber
        SequenceNumber
        DataElementNumber
        DataDictPageNumber
        ElementName
        ElementValue
        ErrorDescription
        DataDictRule
        FDLERule
        OSCARule
        ElementUsedByFDLE
        ElementUsedByOSCA
        DisposedCaseForFDLE
    End Enum
End Module
