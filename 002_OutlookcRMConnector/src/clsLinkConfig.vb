''' <summary>
''' Holds, as public fields with no logic of their own, the settings for one kind of link: singular
''' and plural display names, whether it is used, a reference pattern and identifier, and the names
''' of the main table, an optional sub table (flagged by WithSubTable) and their key and info
''' fields. Strings start empty and the four arrays stay Nothing until a caller fills them.
''' </summary>
Public Class clsLinkConfig
  Public LinkName_Singular As String = String.Empty
  Public LinkName_Plural As String = String.Empty
  Public IsUsed As Boolean = False
  Public RefPattern As String = String.Empty
  Public Identifier As String = String.Empty
  Public DbFldMail_RECID As String = String.Empty
  Public DbTblMain As String = String.Empty
  Public DbFldMain_SID As String = String.Empty
  Public DbFldMain_Name As String = String.Empty
  Public DbFldMain_Info As String = String.Empty
  Public DbFldMain_Info2 As String = String.Empty
  Public DbFldMain_Info3 As String = String.Empty
  Public WithSubTable As Boolean = False
  Public DbFldMail_zRECID As String = String.Empty
  Public DbTblSub As String = String.Empty
  Public DbFldSub_SID As String = String.Empty
  Public DbFldSub_MainSID As String = String.Empty
  Public DbFld_OrgSID As String = String.Empty
  Public DbFld_PersSID As String = String.Empty
  Public Rec_LinkNames() As String = Nothing
  Public Rec_MainSIDs() As String = Nothing
  Public Rec_SubSIDs() As String = Nothing
  Public ResultStates() As String = Nothing

End Class
