'
' The tables the pages read
'
Partial Public Class AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Each table class passes one string as both TableVar and TableName, then registers its
    ''' fields; a True argument marks a key field for KeyFilter.
    ''' </summary>
    Public Class cApplication
        Inherits cTable
        Public ApplicationID As cField
        Public Logo As cField

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New("Application", "Application")
            ApplicationID = AddField("ApplicationID", "ApplicationID", EW_DATATYPE_NUMBER, True)
            ' Logo is a BLOB field, so RenderFields passes its bytes through unformatted as the
            ' view value.
            Logo = AddField("Logo", "Logo", EW_DATATYPE_BLOB)
        End Sub
    End Class

    Public Class cUsers
        Inherits cTable
        Public UserID As cField
        Public UserName As cField
        Public Password As cField
        Public UserLevel As cField

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New("Users", "Users")
            UserID = AddField("UserID", "UserID", EW_DATATYPE_NUMBER, True)
            UserName = AddField("UserName", "UserName", EW_DATATYPE_STRING)
            ' Password is an ordinary string field here; cAdvancedSecurity does not use this class
            ' and queries the Users table directly.
            Password = AddField("Password", "Password", EW_DATATYPE_STRING)
            UserLevel = AddField("UserLevel", "UserLevel", EW_DATATYPE_NUMBER)
        End Sub
    End Class

    Public Class cCompanyAwards
        Inherits cTable
        Public CompanyAwardsID As cField
        Public Name_Unused As cField
        Public Sort As cField
        Public Show As cField

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New("CompanyAwards", "CompanyAwards")
            CompanyAwardsID = AddField("CompanyAwardsID", "CompanyAwardsID", EW_DATATYPE_NUMBER, True)
            Name_Unused = AddField("Name_Unused", "Name_Unused", EW_DATATYPE_STRING)
            Sort = AddField("Sort", "Sort", EW_DATATYPE_NUMBER)
            Show = AddField("Show", "Show", EW_DATATYPE_NUMBER)
        End Sub
    End Class

    ' A master record's names per language, with who added and edited them and when
    Public MustInherit Class cDictionaryTable
        Inherits cTable
        ''' <summary>
        ''' DictionaryID is the key field and is hidden from display through Visible = False.
        ''' </summary>
        Public DictionaryID As cField
        Public MasterKey As cField ' The master record's key
        Public LanguageID As cField
        Public zName As cField
        Public UserID_Add As cField
        Public Date_Add As cField
        Public UserID_Edit As cField
        Public Date_Edit As cField

        Protected Sub New(ByVal TableName As String, ByVal MasterKeyName As String)
            MyBase.New(TableName, TableName)
            DictionaryID = AddField("DictionaryID", "DictionaryID", EW_DATATYPE_NUMBER, True)
            DictionaryID.Visible = False
            ' The subclass supplies the master column's name, for example CompanyAwardsID for
            ' cCompanyAwardsDictionary, so one base class serves each dictionary table.
            MasterKey = AddField(MasterKeyName, MasterKeyName, EW_DATATYPE_NUMBER)
            LanguageID = AddField("LanguageID", "LanguageID", EW_DATATYPE_NUMBER)
            ' The field variable is zName while the column is Name, so phrases and forms use zName
            ' and the SQL uses [Name].
            zName = AddField("zName", "Name", EW_DATATYPE_STRING)
            UserID_Add = AddField("UserID_Add", "UserID_Add", EW_DATATYPE_NUMBER)
            Date_Add = AddField("Date_Add", "Date_Add", EW_DATATYPE_DATE)
            UserID_Edit = AddField("UserID_Edit", "UserID_Edit", EW_DATATYPE_NUMBER)
            Date_Edit = AddField("Date_Edit", "Date_Edit", EW_DATATYPE_DATE)
        End Sub
    End Class

    Public Class cCompanyAwardsDictionary
        Inherits cDictionaryTable

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New("CompanyAwardsDictionary", "CompanyAwardsID")
        End Sub

        ''' <summary>
        ''' Returns the very same cField as MasterKey, so a value set through either one is seen by
        ''' both.
        ''' </summary>
        Public ReadOnly Property CompanyAwardsID() As cField
            Get
                Return MasterKey
            End Get
        End Property
    End Class

    Public Class cFlightCompanyDictionary
        Inherits cDictionaryTable

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New("FlightCompanyDictionary", "FlightCompanyID")
        End Sub

        Public ReadOnly Property FlightCompanyID() As cField
            Get
                Return MasterKey
            End Get
        End Property
    End Class

End Class
