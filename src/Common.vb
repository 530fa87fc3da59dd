Namespace DataCheck
''' <summary>
''' The data the forms and classes share: the lookup sites of 管理データ, the gathered inventory, the
''' category flags of 設定データ and the site being saved.
''' </summary>
Public Module Common

    ''' <summary>
    ''' Per-site values are parallel arrays: slot k of HPID, HPName, HPURL, HPUse and HPDel
    ''' describes one site, and IDCount counts the filled slots (adding two sites in LinkSet raises
    ''' it by two). Use_flg holds the HPID of the site in use, not its slot.
    ''' </summary>
    Public Structure DBData
        Public DB_Path As String
        Public IDCount As Integer
        Public Use_flg As Integer
        Public HPID() As Integer
        Public HPName() As String
        Public HPURL() As String
        Public HPUse() As Integer
        Public HPDel() As Integer
    End Structure

    ''' <summary>
    ''' Every field starts as Nothing. Loading swallows a failed item, so readers must expect
    ''' Nothing in any text or list that was not gathered.
    ''' </summary>
    Public Structure DCheckData
        Public HostNameText As String
        Public IPAdressText As String
        Public GlobalIPAdressText As String
        Public Graphic1Text As String
        Public Graphic2Text As String
        Public CPUText As String
        Public Mother1Text As String
        Public Mother2Text As String
        Public BIOSText As String
        Public MemoryText As String
        Public OS1Text As String
        Public OS2Text As String
        Public OS3Text As String
        Public SOUNDText As String
        Public Monitor1Text As String
        Public Monitor2Text As String
        Public PrinterText As String
        Public DirectXText As String
        Public HDDList() As String
        Public FontList() As String
        Public ProcessList() As String
        Public ApplicationList1() As String
        Public ApplicationList2() As String
        Public InstallList() As String
    End Structure

    Public Structure DBUseData
        Public ID_flg As Integer
        Public Install_flg As Integer
        Public Application_flg As Integer
        Public Process_flg As Integer
        Public PrinterFont_flg As Integer
    End Structure

    ''' <summary>
    ''' Holds one site's values, mirroring a single slot of DBData.
    ''' </summary>
    Public Structure DBSaveData
        Public HPID As Integer
        Public HPName As String
        Public HPURL As String
        Public HPUse As Integer
        Public HPDel As Integer
    End Structure

    ''' <summary>
    ''' Module fields give one program-wide instance of each. These are structures, so assigning one
    ''' to a local copies its scalar fields, but the arrays inside are still shared references.
    ''' </summary>
    Public m_DBData As DBData
    Public m_DCheckData As DCheckData
    Public m_DBUseData As DBUseData
    Public m_DBSaveData As DBSaveData

End Module
End Namespace
