Option Strict Off
Option Explicit On

Partial Public Class clsSettings
    Implements IDisposable

    ''' <summary>
    ''' Each property maps to one string value in the "Database" registry section, named like the
    ''' property except where noted, and asks for "" as the fallback. This class keeps no copy:
    ''' every Get reads the registry and every Set writes it at once. Renaming a value-name string
    ''' orphans settings already stored under the old name.
    ''' </summary>
    Public Property PERS_Grade As String
        Get
            ' In VB, assigning to the property name inside Get sets the getter's result, so this
            ' one line both reads the registry and returns the value. Every getter and setter in
            ' this class passes False as the fourth argument, except the LINK_Sub_MAINID setter at
            ' the end.
            PERS_Grade = GetRegistryValue("Database", "PERS_Grade", "", False)
        End Get
        Set(ByVal Value As String)
            ' Value is passed on unchanged, with no trimming, length check or format check.
            ' Writing "" reads back exactly like a value that was never stored, because the
            ' getter's fallback is also "". Callers therefore cannot tell a cleared field from one
            ' that was never set.
            Call SetRegistryValue("Database", "PERS_Grade", Value, False)
        End Set
    End Property

    ''' <summary>
    ''' Each Get here costs one registry read. Code that reads the same property several times in a
    ''' row reads the registry each time, so it can copy the result into a local variable once
    ''' instead.
    ''' </summary>
    Public Property PERS_Vorname As String
        Get
            PERS_Vorname = GetRegistryValue("Database", "PERS_Vorname", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Vorname", Value, False)
        End Set
    End Property

    ''' <summary>
    ''' The getter and setter must name the same value, here "PERS_Name". If only one string is
    ''' changed, a written value is no longer read back by the same property.
    ''' </summary>
    Public Property PERS_Name As String
        Get
            PERS_Name = GetRegistryValue("Database", "PERS_Name", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Name", Value, False)
        End Set
    End Property

    Public Property PERS_Namenszusatz As String
        Get
            PERS_Namenszusatz = GetRegistryValue("Database", "PERS_Namenszusatz", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Namenszusatz", Value, False)
        End Set
    End Property

    Public Property PERS_Briefanrede As String
        Get
            PERS_Briefanrede = GetRegistryValue("Database", "PERS_Briefanrede", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Briefanrede", Value, False)
        End Set
    End Property

    ''' <summary>
    ''' Declared apart from PERS_Grade further up. The two names differ by one letter, so a caller
    ''' must pick the intended one by its exact spelling.
    ''' </summary>
    Public Property PERS_Grad As String
        Get
            ' PERS_Grad and PERS_Grade are separate registry values. Writing one leaves the other
            ' unchanged.
            PERS_Grad = GetRegistryValue("Database", "PERS_Grad", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Grad", Value, False)
        End Set
    End Property

    Public Property PERS_Position As String
        Get
            PERS_Position = GetRegistryValue("Database", "PERS_Position", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Position", Value, False)
        End Set
    End Property
    Public Property PERS_Abteilung As String
        Get
            PERS_Abteilung = GetRegistryValue("Database", "PERS_Abteilung", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Abteilung", Value, False)
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned as text, with no parsing or formatting. The getter gives back exactly
    ''' the characters last written, and any conversion is left to the caller.
    ''' </summary>
    Public Property PERS_Geburtstag As String
        Get
            PERS_Geburtstag = GetRegistryValue("Database", "PERS_Geburtstag", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Geburtstag", Value, False)
        End Set
    End Property

    Public Property PERS_Jahrestag As String
        Get
            PERS_Jahrestag = GetRegistryValue("Database", "PERS_Jahrestag", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Jahrestag", Value, False)
        End Set
    End Property

    Public Property PERS_Sprache As String
        Get
            PERS_Sprache = GetRegistryValue("Database", "PERS_Sprache", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Sprache", Value, False)
        End Set
    End Property
    ''' <summary>
    ''' This setter declares its parameter as value without ByVal. ByVal is the default for VB.NET
    ''' parameters, so it behaves like the other setters.
    ''' </summary>
    Public Property PERS_Foto As String
        Get
            PERS_Foto = GetRegistryValue("Database", "PERS_Foto", "", False)
        End Get
        Set(value As String)
            Call SetRegistryValue("Database", "PERS_Foto", value, False)
        End Set
    End Property

    Public Property PERS_Bemerkung As String
        Get
            PERS_Bemerkung = GetRegistryValue("Database", "PERS_Bemerkung", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Bemerkung", Value, False)
        End Set
    End Property

    ''' <summary>
    ''' PERS_HauptTelefon and PERS_Telefon are separate values. Nothing here copies one into the
    ''' other or falls back from one to the other.
    ''' </summary>
    Public Property PERS_HauptTelefon As String
        Get
            PERS_HauptTelefon = GetRegistryValue("Database", "PERS_HauptTelefon", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_HauptTelefon", Value, False)
        End Set
    End Property
    Public Property PERS_Telefon As String
        Get
            PERS_Telefon = GetRegistryValue("Database", "PERS_Telefon", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Telefon", Value, False)
        End Set
    End Property
    Public Property PERS_Mobil As String
        Get
            PERS_Mobil = GetRegistryValue("Database", "PERS_Mobil", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Mobil", Value, False)
        End Set
    End Property

    Public Property PERS_AutoTelefon As String
        Get
            PERS_AutoTelefon = GetRegistryValue("Database", "PERS_AutoTelefon", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_AutoTelefon", Value, False)
        End Set
    End Property
    Public Property PERS_FunkTelefon As String
        Get
            PERS_FunkTelefon = GetRegistryValue("Database", "PERS_FunkTelefon", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_FunkTelefon", Value, False)
        End Set
    End Property
    Public Property PERS_Telefax As String
        Get
            PERS_Telefax = GetRegistryValue("Database", "PERS_Telefax", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Telefax", Value, False)
        End Set
    End Property

    Public Property PERS_Mail As String
        Get
            PERS_Mail = GetRegistryValue("Database", "PERS_Mail", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Mail", Value, False)
        End Set
    End Property

    ''' <summary>
    ''' PERS_PRIV_ is a second set of address values, beside the unprefixed PERS_ ones and the
    ''' PERS_SONST_ group further down. Each name is independent, so setting PERS_PRIV_Ort leaves
    ''' PERS_SONST_Ort as it was.
    ''' </summary>
    Public Property PERS_PRIV_Strasse As String
        Get
            PERS_PRIV_Strasse = GetRegistryValue("Database", "PERS_PRIV_Strasse", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_PRIV_Strasse", Value, False)
        End Set
    End Property
    Public Property PERS_PRIV_Postfach As String
        Get
            PERS_PRIV_Postfach = GetRegistryValue("Database", "PERS_PRIV_Postfach", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_PRIV_Postfach", Value, False)
        End Set
    End Property
    Public Property PERS_PRIV_PLZ As String
        Get
            PERS_PRIV_PLZ = GetRegistryValue("Database", "PERS_PRIV_PLZ", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_PRIV_PLZ", Value, False)
        End Set
    End Property

    Public Property PERS_PRIV_Ort As String
        Get
            PERS_PRIV_Ort = GetRegistryValue("Database", "PERS_PRIV_Ort", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_PRIV_Ort", Value, False)
        End Set
    End Property

    Public Property PERS_PRIV_Bundesland As String
        Get
            PERS_PRIV_Bundesland = GetRegistryValue("Database", "PERS_PRIV_Bundesland", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_PRIV_Bundesland", Value, False)
        End Set
    End Property
    Public Property PERS_PRIV_Land As String
        Get
            PERS_PRIV_Land = GetRegistryValue("Database", "PERS_PRIV_Land", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_PRIV_Land", Value, False)
        End Set
    End Property
    Public Property PERS_PRIV_Telefon As String
        Get
            PERS_PRIV_Telefon = GetRegistryValue("Database", "PERS_PRIV_Telefon", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_PRIV_Telefon", Value, False)
        End Set
    End Property

    Public Property PERS_PRIV_Telefax As String
        Get
            PERS_PRIV_Telefax = GetRegistryValue("Database", "PERS_PRIV_Telefax", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_PRIV_Telefax", Value, False)
        End Set
    End Property
    ''' <summary>
    ''' This is the last value of the PERS_PRIV_ group. The PERS_SONST_ group that follows has no
    ''' Telefon, Telefax or Web counterpart.
    ''' </summary>
    Public Property PERS_PRIV_Web As String
        Get
            PERS_PRIV_Web = GetRegistryValue("Database", "PERS_PRIV_Web", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_PRIV_Web", Value, False)
        End Set
    End Property


    ''' <summary>
    ''' PERS_SONST_ repeats the address names of PERS_PRIV_ from Strasse to Land only. Code that
    ''' copies between the two groups has to skip the three PERS_PRIV_ values that have no
    ''' PERS_SONST_ partner.
    ''' </summary>
    Public Property PERS_SONST_Strasse As String
        Get
            PERS_SONST_Strasse = GetRegistryValue("Database", "PERS_SONST_Strasse", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_SONST_Strasse", Value, False)
        End Set
    End Property
    Public Property PERS_SONST_Postfach As String
        Get
            PERS_SONST_Postfach = GetRegistryValue("Database", "PERS_SONST_Postfach", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_SONST_Postfach", Value, False)
        End Set
    End Property
    Public Property PERS_SONST_PLZ As String
        Get
            PERS_SONST_PLZ = GetRegistryValue("Database", "PERS_SONST_PLZ", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_SONST_PLZ", Value, False)
        End Set
    End Property

    Public Property PERS_SONST_Ort As String
        Get
            PERS_SONST_Ort = GetRegistryValue("Database", "PERS_SONST_Ort", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_SONST_Ort", Value, False)
        End Set
    End Property

    Public Property PERS_SONST_Bundesland As String
        Get
            PERS_SONST_Bundesland = GetRegistryValue("Database", "PERS_SONST_Bundesland", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_SONST_Bundesland", Value, False)
        End Set
    End Property
    Public Property PERS_SONST_Land As String
        Get
            PERS_SONST_Land = GetRegistryValue("Database", "PERS_SONST_Land", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_SONST_Land", Value, False)
        End Set
    End Property
    Public Property PERS_Kategorie As String
        Get
            PERS_Kategorie = GetRegistryValue("Database", "PERS_Kategorie", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Kategorie", Value, False)
        End Set
    End Property

    Public Property PERS_AssistentName As String
        Get
            PERS_AssistentName = GetRegistryValue("Database", "PERS_AssistentName", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_AssistentName", Value, False)
        End Set
    End Property
    Public Property PERS_AssistentTel As String
        Get
            PERS_AssistentTel = GetRegistryValue("Database", "PERS_AssistentTel", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_AssistentTel", Value, False)
        End Set
    End Property
    ''' <summary>
    ''' The empty parentheses declare no parameter, so PERS_Userfield1() and PERS_Userfield1 are the
    ''' same parameterless property. It is not indexed like the LINK_ properties below.
    ''' </summary>
    Public Property PERS_Userfield1() As String
        Get
            PERS_Userfield1 = GetRegistryValue("Database", "PERS_Userfield1", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Userfield1", Value, False)
        End Set
    End Property
    ''' <summary>
    ''' Userfield1 to Userfield4 are four fixed properties, each with its digit inside the value
    ''' name, rather than one indexed property. A fifth field needs its own declaration.
    ''' </summary>
    Public Property PERS_Userfield2() As String
        Get
            PERS_Userfield2 = GetRegistryValue("Database", "PERS_Userfield2", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Userfield2", Value, False)
        End Set
    End Property
    Public Property PERS_Userfield3() As String
        Get
            PERS_Userfield3 = GetRegistryValue("Database", "PERS_Userfield3", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Userfield3", Value, False)
        End Set
    End Property
    Public Property PERS_Userfield4() As String
        Get
            PERS_Userfield4 = GetRegistryValue("Database", "PERS_Userfield4", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_Userfield4", Value, False)
        End Set
    End Property
    Public Property PERS_SID_Firma As String
        Get
            PERS_SID_Firma = GetRegistryValue("Database", "PERS_SID_Firma", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_SID_Firma", Value, False)
        End Set
    End Property

    Public Property PERS_REL_Emp As String
        Get
            PERS_REL_Emp = GetRegistryValue("Database", "PERS_REL_Emp", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_REL_Emp", Value, False)
        End Set
    End Property
    Public Property PERS_ErfDat As String
        Get
            PERS_ErfDat = GetRegistryValue("Database", "PERS_ErfDat", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_ErfDat", Value, False)
        End Set
    End Property

    Public Property PERS_ErfUser As String
        Get
            PERS_ErfUser = GetRegistryValue("Database", "PERS_ErfUser", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_ErfUser", Value, False)
        End Set
    End Property

    Public Property PERS_LastDat As String
        Get
            PERS_LastDat = GetRegistryValue("Database", "PERS_LastDat", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_LastDat", Value, False)
        End Set
    End Property
    ''' <summary>
    ''' CategoryModel is checked on every Get. Changing it takes effect on the next read, without
    ''' rewriting the stored PERS_LastCat value.
    ''' </summary>
    Public Property PERS_LastCat As String
        Get
            ' Only the getter checks CategoryModel; the setter writes regardless of it. A value
            ' saved while another model is active stays in the registry and is returned again once
            ' CategoryModel is 1.
            If CategoryModel <> 1 Then Return ""
            ' Return is used here instead of assigning to the property name, so both paths through
            ' this getter end in an explicit Return.
            Return GetRegistryValue("Database", "PERS_LastCat", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_LastCat", Value, False)
        End Set
    End Property

    Public Property PERS_LastUser As String
        Get
            PERS_LastUser = GetRegistryValue("Database", "PERS_LastUser", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "PERS_LastUser", Value, False)
        End Set
    End Property

    ''' <summary>
    ''' Read with the "" fallback, as is Table_KOMMUNIKATION. An unset entry yields "" rather than a
    ''' built-in name, so callers that need a name must handle the empty case themselves.
    ''' </summary>
    Public Property Table_FIRMEN As String
        Get
            Table_FIRMEN = GetRegistryValue("Database", "Table_FIRMEN", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "Table_FIRMEN", Value, False)
        End Set
    End Property

    Public Property FIRM_SID As String
        Get
            FIRM_SID = GetRegistryValue("Database", "FIRM_SID", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_SID", Value, False)
        End Set
    End Property
    Public Property FIRM_Kennung As String
        Get
            FIRM_Kennung = GetRegistryValue("Database", "FIRM_Kennung", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Kennung", Value, False)
        End Set
    End Property

    Public Property FIRM_LOESCH_CHECK As String
        Get
            FIRM_LOESCH_CHECK = GetRegistryValue("Database", "FIRM_LOESCH_CHECK", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_LOESCH_CHECK", Value, False)
        End Set
    End Property

    ''' <summary>
    ''' FIRM_Firma1 to FIRM_Firma3 are three fixed properties with the digit in the value name.
    ''' FIRM_Number, declared between them, is an unrelated separate value.
    ''' </summary>
    Public Property FIRM_Firma1 As String
        Get
            FIRM_Firma1 = GetRegistryValue("Database", "FIRM_Firma1", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Firma1", Value, False)
        End Set
    End Property

    Public Property FIRM_Number As String
        Get
            FIRM_Number = GetRegistryValue("Database", "FIRM_Number", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Number", Value, False)
        End Set
    End Property

    Public Property FIRM_Firma2 As String
        Get
            FIRM_Firma2 = GetRegistryValue("Database", "FIRM_Firma2", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Firma2", Value, False)
        End Set
    End Property

    Public Property FIRM_Firma3 As String
        Get
            FIRM_Firma3 = GetRegistryValue("Database", "FIRM_Firma3", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Firma3", Value, False)
        End Set
    End Property

    Public Property FIRM_Strasse As String
        Get
            FIRM_Strasse = GetRegistryValue("Database", "FIRM_Strasse", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Strasse", Value, False)
        End Set
    End Property

    Public Property FIRM_Postfach As String
        Get
            FIRM_Postfach = GetRegistryValue("Database", "FIRM_Postfach", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Postfach", Value, False)
        End Set
    End Property

    Public Property FIRM_PLZ As String
        Get
            FIRM_PLZ = GetRegistryValue("Database", "FIRM_PLZ", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_PLZ", Value, False)
        End Set
    End Property

    Public Property FIRM_Ort As String
        Get
            FIRM_Ort = GetRegistryValue("Database", "FIRM_Ort", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Ort", Value, False)
        End Set
    End Property

    Public Property FIRM_Bundesland As String
        Get
            FIRM_Bundesland = GetRegistryValue("Database", "FIRM_Bundesland", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Bundesland", Value, False)
        End Set
    End Property

    Public Property FIRM_Land As String
        Get
            FIRM_Land = GetRegistryValue("Database", "FIRM_Land", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Land", Value, False)
        End Set
    End Property
    ''' <summary>
    ''' FIRM_ uses numbered names (FIRM_Telefon1, FIRM_Telefon2, FIRM_Telefax1), while PERS_ uses
    ''' unnumbered PERS_Telefon and PERS_Telefax. Code that moves values between the two groups must
    ''' map these names itself.
    ''' </summary>
    Public Property FIRM_Telefon1 As String
        Get
            FIRM_Telefon1 = GetRegistryValue("Database", "FIRM_Telefon1", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Telefon1", Value, False)
        End Set
    End Property
    Public Property FIRM_Telefon2 As String
        Get
            FIRM_Telefon2 = GetRegistryValue("Database", "FIRM_Telefon2", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Telefon2", Value, False)
        End Set
    End Property
    Public Property FIRM_Telefax1 As String
        Get
            FIRM_Telefax1 = GetRegistryValue("Database", "FIRM_Telefax1", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Telefax1", Value, False)
        End Set
    End Property

    Public Property FIRM_Mail As String
        Get
            FIRM_Mail = GetRegistryValue("Database", "FIRM_Mail", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Mail", Value, False)
        End Set
    End Property

    Public Property FIRM_Web As String
        Get
            FIRM_Web = GetRegistryValue("Database", "FIRM_Web", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Web", Value, False)
        End Set
    End Property
    Public Property FIRM_Bemerkung As String
        Get
            FIRM_Bemerkung = GetRegistryValue("Database", "FIRM_Bemerkung", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Bemerkung", Value, False)
        End Set
    End Property

    Public Property FIRM_Kategorie As String
        Get
            FIRM_Kategorie = GetRegistryValue("Database", "FIRM_Kategorie", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_Kategorie", Value, False)
        End Set
    End Property
    Public Property FIRM_REL_Emp As String
        Get
            FIRM_REL_Emp = GetRegistryValue("Database", "FIRM_REL_Emp", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_REL_Emp", Value, False)
        End Set
    End Property
    ''' <summary>
    ''' Handled like PERS_ErfDat: the text is stored and returned as it is, and nothing here checks
    ''' or converts it.
    ''' </summary>
    Public Property FIRM_ErfDat As String
        Get
            FIRM_ErfDat = GetRegistryValue("Database", "FIRM_ErfDat", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_ErfDat", Value, False)
        End Set
    End Property

    Public Property FIRM_ErfUser As String
        Get
            FIRM_ErfUser = GetRegistryValue("Database", "FIRM_ErfUser", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_ErfUser", Value, False)
        End Set
    End Property

    Public Property FIRM_LastDat As String
        Get
            FIRM_LastDat = GetRegistryValue("Database", "FIRM_LastDat", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_LastDat", Value, False)
        End Set
    End Property
    ''' <summary>
    ''' Declared like PERS_LastCat, so the same CategoryModel check decides what the getter returns.
    ''' </summary>
    Public Property FIRM_LastCat As String
        Get
            ' Same rule as PERS_LastCat: the setter always writes, and the getter yields "" unless
            ' CategoryModel is 1.
            If CategoryModel <> 1 Then Return ""
            Return GetRegistryValue("Database", "FIRM_LastCat", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_LastCat", Value, False)
        End Set
    End Property

    Public Property FIRM_LastUser As String
        Get
            FIRM_LastUser = GetRegistryValue("Database", "FIRM_LastUser", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "FIRM_LastUser", Value, False)
        End Set
    End Property
    ''' <summary>
    ''' The KOMM_ values start here. As everywhere in this class, each one is read from and written
    ''' to the same "Database" section.
    ''' </summary>
    Public Property Table_KOMMUNIKATION As String
        Get
            Table_KOMMUNIKATION = GetRegistryValue("Database", "Table_KOMMUNIKATION", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "Table_KOMMUNIKATION", Value, False)
        End Set
    End Property


    Public Property KOMM_SID As String
        Get
            KOMM_SID = GetRegistryValue("Database", "KOMM_SID", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_SID", Value, False)
        End Set
    End Property
    Public Property KOMM_RECID_KOMM As String
        Get
            KOMM_RECID_KOMM = GetRegistryValue("Database", "KOMM_RECID_KOMM", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_RECID_KOMM", Value, False)
        End Set
    End Property


    Public Property KOMM_Beginn As String
        Get
            KOMM_Beginn = GetRegistryValue("Database", "KOMM_Beginn", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Beginn", Value, False)
        End Set
    End Property

    ''' <summary>
    ''' KOMM_Beginn and KOMM_BeginnStd are separate values, as are KOMM_Ende and KOMM_EndeStd below.
    ''' Writing one value of a pair leaves its partner unchanged.
    ''' </summary>
    Public Property KOMM_BeginnStd As String
        Get
            KOMM_BeginnStd = GetRegistryValue("Database", "KOMM_BeginnStd", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_BeginnStd", Value, False)
        End Set
    End Property

    Public Property KOMM_Ende As String
        Get
            KOMM_Ende = GetRegistryValue("Database", "KOMM_Ende", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Ende", Value, False)
        End Set
    End Property

    Public Property KOMM_EndeStd As String
        Get
            KOMM_EndeStd = GetRegistryValue("Database", "KOMM_EndeStd", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_EndeStd", Value, False)
        End Set
    End Property

    Public Property KOMM_Betreff As String
        Get
            KOMM_Betreff = GetRegistryValue("Database", "KOMM_Betreff", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Betreff", Value, False)
        End Set
    End Property

    Public Property KOMM_Ort As String
        Get
            KOMM_Ort = GetRegistryValue("Database", "KOMM_Ort", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Ort", Value, False)
        End Set
    End Property
    ''' <summary>
    ''' KOMM_Beginn2 has its own value name. A change to it does not affect KOMM_Beginn, and the
    ''' reverse holds too.
    ''' </summary>
    Public Property KOMM_Beginn2 As String
        Get
            KOMM_Beginn2 = GetRegistryValue("Database", "KOMM_Beginn2", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Beginn2", Value, False)
        End Set
    End Property

    Public Property KOMM_Fertig As String
        Get
            KOMM_Fertig = GetRegistryValue("Database", "KOMM_Fertig", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Fertig", Value, False)
        End Set
    End Property

    Public Property KOMM_ErledigtVon As String
        Get
            KOMM_ErledigtVon = GetRegistryValue("Database", "KOMM_ErledigtVon", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_ErledigtVon", Value, False)
        End Set
    End Property

    Public Property KOMM_Bemerkung As String
        Get
            KOMM_Bemerkung = GetRegistryValue("Database", "KOMM_Bemerkung", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Bemerkung", Value, False)
        End Set
    End Property

    Public Property KOMM_Typ As String
        Get
            KOMM_Typ = GetRegistryValue("Database", "KOMM_Typ", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Typ", Value, False)
        End Set
    End Property
    Public Property KOMM_Dir As String
        Get
            KOMM_Dir = GetRegistryValue("Database", "KOMM_Dir", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Dir", Value, False)
        End Set
    End Property
    Public Property KOMM_Prio As String
        Get
            KOMM_Prio = GetRegistryValue("Database", "KOMM_Prio", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Prio", Value, False)
        End Set
    End Property
    Public Property KOMM_Status As String
        Get
            KOMM_Status = GetRegistryValue("Database", "KOMM_Status", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Status", Value, False)
        End Set
    End Property
    Public Property KOMM_Anhang As String
        Get
            KOMM_Anhang = GetRegistryValue("Database", "KOMM_Anhang", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Anhang", Value, False)
        End Set
    End Property
    ''' <summary>
    ''' Held as text like every other field. Unlike LINK_Model, no Val or CInt is applied, so a
    ''' caller that needs a number must convert it and also handle "".
    ''' </summary>
    Public Property KOMM_AnzahlAnhaenge As String
        Get
            KOMM_AnzahlAnhaenge = GetRegistryValue("Database", "KOMM_AnzahlAnhaenge", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_AnzahlAnhaenge", Value, False)
        End Set
    End Property
    Public Property KOMM_Kategorie As String
        Get
            KOMM_Kategorie = GetRegistryValue("Database", "KOMM_Kategorie", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Kategorie", Value, False)
        End Set
    End Property


    Public Property KOMM_Tn_Erf As String
        Get
            KOMM_Tn_Erf = GetRegistryValue("Database", "KOMM_Tn_Erf", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Tn_Erf", Value, False)
        End Set
    End Property
    Public Property KOMM_Tn_Opt As String
        Get
            KOMM_Tn_Opt = GetRegistryValue("Database", "KOMM_Tn_Opt", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Tn_Opt", Value, False)
        End Set
    End Property

    Public Property KOMM_Pfad As String
        Get
            KOMM_Pfad = GetRegistryValue("Database", "KOMM_Pfad", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Pfad", Value, False)
        End Set
    End Property

    Public Property KOMM_BLOB As String
        Get
            KOMM_BLOB = GetRegistryValue("Database", "KOMM_BLOB", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_BLOB", Value, False)
        End Set
    End Property

    Public Property KOMM_Datei As String
        Get
            KOMM_Datei = GetRegistryValue("Database", "KOMM_Datei", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_Datei", Value, False)
        End Set
    End Property
    ''' <summary>
    ''' KOMM_SID_Firma and KOMM_SID_Pers are fixed names, while the KOMM_SID_Link values below take
    ''' an index.
    ''' </summary>
    Public Property KOMM_SID_Firma As String
        Get
            KOMM_SID_Firma = GetRegistryValue("Database", "KOMM_SID_Firma", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_SID_Firma", Value, False)
        End Set
    End Property
    Public Property KOMM_SID_Pers As String
        Get
            KOMM_SID_Pers = GetRegistryValue("Database", "KOMM_SID_Pers", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_SID_Pers", Value, False)
        End Set
    End Property
    ''' <summary>
    ''' This is an indexed property, so KOMM_SID_Link(1) and KOMM_SID_Link(2) are separate registry
    ''' values. The class keeps no list of the indexes in use, so callers must know which ones they
    ''' use.
    ''' </summary>
    Public Property KOMM_SID_Link(ByVal Index As Integer) As String
        Get
            ' Index is appended directly to the value name, so Index 2 reads and writes
            ' "KOMM_SID_Link2". No range check is made.
            KOMM_SID_Link = GetRegistryValue("Database", "KOMM_SID_Link" & Index.ToString, "", False)
        End Get
        Set(ByVal Value As String)
            ' Builds the name with the same concatenation as the getter. For example, Index 0
            ' writes "KOMM_SID_Link0", which the getter with Index 0 reads back. Both prefixes
            ' must stay identical.
            Call SetRegistryValue("Database", "KOMM_SID_Link" & Index.ToString, Value, False)
        End Set
    End Property

    Public Property KOMM_REL_Emp As String
        Get
            ' The value name is "KOMM_SID_Emp", not the property name. It must stay as written, or
            ' values already saved under it are no longer found. PERS_REL_Emp and FIRM_REL_Emp use
            ' "REL" in their names.
            KOMM_REL_Emp = GetRegistryValue("Database", "KOMM_SID_Emp", "", False)
        End Get
        Set(ByVal Value As String)
            ' Writes the same "KOMM_SID_Emp" name that the getter reads, so a value set here is
            ' read back through KOMM_REL_Emp.
            Call SetRegistryValue("Database", "KOMM_SID_Emp", Value, False)
        End Set
    End Property

    Public Property KOMM_REL_Deleg As String
        Get
            ' The value name is "KOMM_SID_Deleg", not the property name. Changing it would orphan
            ' values already saved under that name.
            KOMM_REL_Deleg = GetRegistryValue("Database", "KOMM_SID_Deleg", "", False)
        End Get
        Set(ByVal Value As String)
            ' As with KOMM_REL_Emp, the setter and getter share the name "KOMM_SID_Deleg". No
            ' registry value named "KOMM_REL_Deleg" is ever read or written.
            Call SetRegistryValue("Database", "KOMM_SID_Deleg", Value, False)
        End Set
    End Property

    Public Property KOMM_ErfDat As String
        Get
            KOMM_ErfDat = GetRegistryValue("Database", "KOMM_ErfDat", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_ErfDat", Value, False)
        End Set
    End Property

    Public Property KOMM_ErfUser As String
        Get
            KOMM_ErfUser = GetRegistryValue("Database", "KOMM_ErfUser", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_ErfUser", Value, False)
        End Set
    End Property

    Public Property KOMM_LastDat As String
        Get
            KOMM_LastDat = GetRegistryValue("Database", "KOMM_LastDat", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_LastDat", Value, False)
        End Set
    End Property

    Public Property KOMM_LastUser As String
        Get
            KOMM_LastUser = GetRegistryValue("Database", "KOMM_LastUser", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_LastUser", Value, False)
        End Set
    End Property
    ''' <summary>
    ''' This is the third getter with the CategoryModel check, next to PERS_LastCat and
    ''' FIRM_LastCat. A change to that rule has to be made in all three places.
    ''' </summary>
    Public Property KOMM_LastCat As String
        Get
            ' Same rule as PERS_LastCat: the setter always writes, and the getter yields "" unless
            ' CategoryModel is 1.
            If CategoryModel <> 1 Then Return ""
            Return GetRegistryValue("Database", "KOMM_LastCat", "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "KOMM_LastCat", Value, False)
        End Set
    End Property
    Public Property LINK_Name_Plural(ByVal Index As Integer) As String
        Get
            ' Index is not range-checked; it is appended as decimal text to form the value name.
            ' Index 3 gives "LINK_Name_Plural3", and a negative index gives a name such as
            ' "LINK_Name_Plural-1". Each index is an independent link definition, and every
            ' indexed property here asks for the "" fallback except LINK_Pattern and LINK_Model.
            LINK_Name_Plural = GetRegistryValue("Database", "LINK_Name_Plural" & Index.ToString, "", False)
        End Get
        Set(ByVal Value As String)
            ' Appends Index the same way as the getter. Setting LINK_Name_Plural(3) writes
            ' "LINK_Name_Plural3", which only Index 3 reads back, and Index 30 writes the separate
            ' name "LINK_Name_Plural30".
            Call SetRegistryValue("Database", "LINK_Name_Plural" & Index.ToString, Value, False)
        End Set
    End Property
    ''' <summary>
    ''' For any one index, the singular and plural names are two separate values. Setting one leaves
    ''' the other as it is stored.
    ''' </summary>
    Public Property LINK_Name_Singular(ByVal Index As Integer) As String
        Get
            LINK_Name_Singular = GetRegistryValue("Database", "LINK_Name_Singular" & Index.ToString, "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "LINK_Name_Singular" & Index.ToString, Value, False)
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other indexed properties, an index with no stored pattern yields the fallback
    ''' regex below rather than "".
    ''' </summary>
    Public Property LINK_Pattern(ByVal Index As Integer) As String
        Get
            ' The fallback is a regex with one capture group that matches a bracketed "[X:...]"
            ' tag; for "[X:123]" it captures "123". This text must stay identical to the one
            ' stripped in the setter below, or saving the default will store the pattern itself
            ' instead of removing it.
            LINK_Pattern = GetRegistryValue("Database", "LINK_Pattern" & Index.ToString, "\[X:([^\[]+)\]", False)
        End Get
        Set(ByVal Value As String)
            ' String.Replace matches literal text, not a regex. Every occurrence of the default
            ' pattern text is removed before saving, so assigning exactly the default writes an
            ' empty string. A pattern that embeds the default text, such as "A\[X:([^\[]+)\]B", is
            ' stored as "AB". Assigning Nothing throws a NullReferenceException at Replace.
            Call SetRegistryValue("Database", "LINK_Pattern" & Index.ToString, Value.Replace("\[X:([^\[]+)\]", ""), False)
        End Set
    End Property
    ''' <summary>
    ''' The only Integer-typed property in this class. Index forms the value name as elsewhere, so
    ''' setting LINK_Model(2) = 7 stores "7" under "LINK_Model2", and the getter parses it back to
    ''' 7.
    ''' </summary>
    Public Property LINK_Model(ByVal Index As Integer) As Integer
        Get
            ' Val reads only the leading numeric part and yields 0 when there is none, so "3abc"
            ' gives 3 and "abc" gives 0. CInt then rounds half to even ("2.5" gives 2) and throws
            ' OverflowException for values outside the Int32 range. The "0" fallback also parses
            ' to 0.
            LINK_Model = CInt(Val(GetRegistryValue("Database", "LINK_Model" & Index.ToString, "0", False)))
        End Get
        Set(ByVal Value As Integer)
            ' Written as plain decimal text, which the getter parses back through Val.
            Call SetRegistryValue("Database", "LINK_Model" & Index.ToString, Value.ToString, False)
        End Set
    End Property
    ''' <summary>
    ''' LINK_Main_Table and LINK_Main_ID belong together only by sharing the same index. Nothing
    ''' here checks that both are set for that index.
    ''' </summary>
    Public Property LINK_Main_Table(ByVal Index As Integer) As String
        Get
            LINK_Main_Table = GetRegistryValue("Database", "LINK_Main_Table" & Index.ToString, "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "LINK_Main_Table" & Index.ToString, Value, False)
        End Set
    End Property
    Public Property LINK_Main_ID(ByVal Index As Integer) As String
        Get
            LINK_Main_ID = GetRegistryValue("Database", "LINK_Main_ID" & Index.ToString, "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "LINK_Main_ID" & Index.ToString, Value, False)
        End Set
    End Property
    ''' <summary>
    ''' Appends the index directly, so Index 5 reads and writes "LINK_Identifier5".
    ''' </summary>
    Public Property LINK_Identifier(ByVal Index As Integer) As String
        Get
            LINK_Identifier = GetRegistryValue("Database", "LINK_Identifier" & Index.ToString, "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "LINK_Identifier" & Index.ToString, Value, False)
        End Set
    End Property
    Public Property LINK_Info1(ByVal Index As Integer) As String
        Get
            ' Info1 to Info3 and Complete put an underscore before the index: Index 2 gives
            ' "LINK_Info1_2". The other LINK properties append the index directly, as in
            ' "LINK_Model2". Keep each format as it is, or values stored under the old name are no
            ' longer read.
            LINK_Info1 = GetRegistryValue("Database", "LINK_Info1_" & Index.ToString, "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "LINK_Info1_" & Index.ToString, Value, False)
        End Set
    End Property
    ''' <summary>
    ''' Uses the same underscore format as LINK_Info1, so Index 4 reads "LINK_Info2_4".
    ''' </summary>
    Public Property LINK_Info2(ByVal Index As Integer) As String
        Get
            LINK_Info2 = GetRegistryValue("Database", "LINK_Info2_" & Index.ToString, "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "LINK_Info2_" & Index.ToString, Value, False)
        End Set
    End Property
    ''' <summary>
    ''' Also uses the underscore, so Index 0 gives "LINK_Info3_0".
    ''' </summary>
    Public Property LINK_Info3(ByVal Index As Integer) As String
        Get
            LINK_Info3 = GetRegistryValue("Database", "LINK_Info3_" & Index.ToString, "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "LINK_Info3_" & Index.ToString, Value, False)
        End Set
    End Property
    ''' <summary>
    ''' Takes the underscore as well, though its name has no digit of its own. Index 2 gives
    ''' "LINK_Complete_2", not "LINK_Complete2".
    ''' </summary>
    Public Property LINK_Complete(ByVal Index As Integer) As String
        Get
            LINK_Complete = GetRegistryValue("Database", "LINK_Complete_" & Index.ToString, "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "LINK_Complete_" & Index.ToString, Value, False)
        End Set
    End Property
    ''' <summary>
    ''' No underscore here, so Index 1 gives "LINK_FIRMID1".
    ''' </summary>
    Public Property LINK_FIRMID(ByVal Index As Integer) As String
        Get
            LINK_FIRMID = GetRegistryValue("Database", "LINK_FIRMID" & Index.ToString, "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "LINK_FIRMID" & Index.ToString, Value, False)
        End Set
    End Property
    ''' <summary>
    ''' Follows the same direct format as LINK_FIRMID, so Index 1 gives "LINK_PERSID1". For one
    ''' index, the two are separate values.
    ''' </summary>
    Public Property LINK_PERSID(ByVal Index As Integer) As String
        Get
            LINK_PERSID = GetRegistryValue("Database", "LINK_PERSID" & Index.ToString, "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "LINK_PERSID" & Index.ToString, Value, False)
        End Set
    End Property
    ''' <summary>
    ''' LINK_Sub_Table and LINK_Main_Table are different value names for the same index. Setting one
    ''' does not fill in the other.
    ''' </summary>
    Public Property LINK_Sub_Table(ByVal Index As Integer) As String
        Get
            LINK_Sub_Table = GetRegistryValue("Database", "LINK_Sub_Table" & Index.ToString, "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "LINK_Sub_Table" & Index.ToString, Value, False)
        End Set
    End Property
    ''' <summary>
    ''' Index 2 gives "LINK_Sub_ID2". It is kept apart from LINK_Main_ID2 and from LINK_Sub_MAINID2
    ''' below.
    ''' </summary>
    Public Property LINK_Sub_ID(ByVal Index As Integer) As String
        Get
            LINK_Sub_ID = GetRegistryValue("Database", "LINK_Sub_ID" & Index.ToString, "", False)
        End Get
        Set(ByVal Value As String)
            Call SetRegistryValue("Database", "LINK_Sub_ID" & Index.ToString, Value, False)
        End Set
    End Property

    ''' <summary>
    ''' Each index has its own value, e.g. Index 3 writes "LINK_Sub_MAINID3".
    ''' </summary>
    Public Property LINK_Sub_MAINID(ByVal Index As Integer) As String
        Get
            ' This getter passes False like all the others, so reading and writing this property
            ' differ in their fourth argument.
            LINK_Sub_MAINID = GetRegistryValue("Database", "LINK_Sub_MAINID" & Index.ToString, "", False)
        End Get
        Set(value As String)
            ' Unlike every other setter here, this call passes only three arguments, so
            ' SetRegistryValue must accept three through an optional parameter or an overload, and
            ' that default applies. Leaving out Call changes nothing in VB.
            SetRegistryValue("Database", "LINK_Sub_MAINID" & Index.ToString, value)
        End Set
    End Property

End Class
