' Stand-in for the ADOX (Microsoft ADO Ext. for DDL and Security) interop assembly: declarations
' only of the members DB_Class.MDB_CRTDATABASE names, as an interop assembly holds them. There is
' no COM here; nothing calls that function.
Namespace ADOX

Public Enum DataTypeEnum
    adInteger = 3
    adVarWChar = 202
End Enum

Public Enum ColumnAttributesEnum
    adColNullable = 2
End Enum

Public Enum KeyTypeEnum
    adKeyPrimary = 1
End Enum

Public Interface [Property]
    Property Value As Object
End Interface

Public Interface Properties
    Default ReadOnly Property Item(ByVal Index As Object) As [Property]
End Interface

Public Interface Column
    Property Attributes As ColumnAttributesEnum
    ReadOnly Property Properties As Properties
End Interface

Public Interface Columns
    Default ReadOnly Property Item(ByVal Index As Object) As Column
    Sub Append(ByVal Item As Object, Optional ByVal Type As DataTypeEnum = DataTypeEnum.adVarWChar, Optional ByVal DefinedSize As Integer = 0)
End Interface

Public Interface Keys
    Sub Append(ByVal Item As Object, Optional ByVal Type As KeyTypeEnum = KeyTypeEnum.adKeyPrimary, Optional ByVal Column As Object = Nothing, Optional ByVal RelatedTable As String = "", Optional ByVal RelatedColumn As String = "")
End Interface

Public Interface Index
End Interface

Public Interface Table
    Property Name As String
    Property ParentCatalog As Catalog
    ReadOnly Property Columns As Columns
    ReadOnly Property Keys As Keys
End Interface

Public Interface Tables
    Default ReadOnly Property Item(ByVal Index As Object) As Table
    Sub Append(ByVal Item As Object)
End Interface

Public Interface Catalog
    ReadOnly Property Tables As Tables
    Function Create(ByVal ConnectString As String) As Object
End Interface

End Namespace
