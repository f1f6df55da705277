' Manages per-user option settings, each stored as a description and a value in text. Get methods
' look up the cache under a key built from the option ID or the user ID. On a miss they read
' through SiteProvider.GeneralData, convert details records into UserOption objects and pass the
' result to CacheData. Insert and delete call the data layer and then purge by the user's key
' start, so the next read reloads.
Imports System.ComponentModel

Imports JalnoNix

<DataObject()>
Public Class UserOption

    Inherits RSBase

#Region "Properties"
    Private _UserID As Int32
    Property UserID() As Int32
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Int32)
            _UserID = Value
        End Set
    End Property


    Private _OptionDescription As String = ""
    Property OptionDescription() As String
        Get
            Return _OptionDescription
        End Get
        Set(ByVal Value As String)
            _OptionDescription = Value
        End Set
    End Property


    Private _OptionValue As String = ""
    Property OptionValue() As String
        Get
            Return _OptionValue
        End Get
        Set(ByVal Value As String)
            _OptionValue = Value
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub


    ''' <summary>
    ''' Unlike UserFolderSecurity, this constructor sets the inherited ID from the option's own key.
    ''' The modification fields stay at their RSBase defaults.
    ''' </summary>
    Public Sub New(ByVal userOptionID As Integer, ByVal userID As Integer, ByVal optionDescription As String, ByVal optionValue As String)
        ID = userOptionID
        Me.UserID = userID
        Me.OptionDescription = optionDescription
        Me.OptionValue = optionValue
    End Sub
#End Region

#Region "Private Conversion Methods"
    Private Shared Function GetUserOptionFromUserOptionDetails(ByVal record As JalnoNix.UserOptionDetails) As UserOption
        If (IsNothing(record)) Then
            Return Nothing
        Else
            Return New UserOption(record.ID,
                       record.UserID,
                       record.OptionDescription,
                       record.OptionValue)
        End If
    End Function

    ''' <summary>
    ''' recordset must not be Nothing, because For Each over Nothing throws.
    ''' </summary>
    Private Shared Function GetUserOptionListFromUserOptionDetailsList(ByVal recordset As List(Of JalnoNix.UserOptionDetails)) As List(Of UserOption)
        Dim records As List(Of UserOption) = New List(Of UserOption)()
        For Each record As JalnoNix.UserOptionDetails In recordset
            records.Add(GetUserOptionFromUserOptionDetails(record))
        Next
        Return records
    End Function
#End Region

#Region "Methods"
    ''' <summary>
    ''' The key "userOption_ID12" holds no user ID, so the per-user purges in the insert and in
    ''' DeleteUserOptionByUserIDAndDescription leave it in place; only DeleteUserOptionByUserID
    ''' drops these entries. A missing option converts to Nothing, which CacheData does not store,
    ''' so lookups for absent IDs reach the data layer every time.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Select, True)>
    Public Shared Function GetOptionByID(ByVal userOptionID As Integer) As UserOption
        'Create a cache key for the user option data
        Dim cacheKey As String = "userOption_ID" & userOptionID.ToString

        'Attempt to load the user option
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return CType(Cache(cacheKey), UserOption)
        Else
            Dim record As UserOption = GetUserOptionFromUserOptionDetails(SiteProvider.GeneralData.GetUserOptionByID(userOptionID))
            CacheData(cacheKey, record)
            Return record
        End If
    End Function


    ''' <summary>
    ''' For user 5 the key is "userOption_UserID5". An empty list is non-null and is still cached.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)>
    Public Shared Function GetOptionByUserID(ByVal userID As Integer) As List(Of UserOption)
        'Create a cache key for the user option data
        Dim cacheKey As String = "userOption_UserID" & userID.ToString

        'Attempt to load the user options
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return CType(Cache(cacheKey), List(Of UserOption))
        Else
            Dim recordset As List(Of UserOption) = GetUserOptionListFromUserOptionDetailsList(SiteProvider.GeneralData.GetUserOptionsByUserID(userID))
            CacheData(cacheKey, recordset)
            Return recordset
        End If
    End Function


    ''' <summary>
    ''' The description is appended directly, so user 5 with "Theme" uses "userOption_UserID5Theme".
    ''' That key starts with the list key and falls under the same per-user purge.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)>
    Public Shared Function GetOptionValueByUserIDAndDescription(ByVal userID As Integer, ByVal optionDescription As String) As String
        'Create a cache key for the user option data
        Dim cacheKey As String = "userOption_UserID" & userID.ToString & optionDescription
        Dim Value As String = ""

        'Attempt to load the option value
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Value = Cache(cacheKey).ToString
        Else
            ' When the data layer returns Nothing, CacheData stores nothing and the caller gets
            ' Nothing, not the "" set above.
            Value = SiteProvider.GeneralData.GetUserOptionValueByUserIDAndDescription(userID, optionDescription)
            CacheData(cacheKey, Value)
        End If

        Return Value
    End Function


    Public Shared Function InsertUserOption(ByVal userID As Integer, ByVal optionDescription As String, ByVal optionValue As String) As Integer

        Dim record As New JalnoNix.UserOptionDetails(userID, optionDescription, optionValue)
        Dim result As Integer = SiteProvider.GeneralData.InsertUserOption(record)

        'Invalidate the cache
        PurgeCacheItems("userOption_UserID" & userID.ToString)

        Return result
    End Function


    <DataObjectMethod(DataObjectMethodType.Delete, True)>
    Public Shared Function DeleteUserOptionByUserIDAndDescription(ByVal userID As Integer, ByVal optionDescription As String) As Boolean
        ' The purge afterwards uses the per-user prefix, for example
        ' "userOption_UserID5", which covers the list key and every description key.
        Dim result As Boolean = SiteProvider.GeneralData.DeleteUserOptionByUserIDAndDescription(userID, optionDescription)

        'Invalidate the cache
        PurgeCacheItems("userOption_UserID" & userID.ToString)

        Return result
    End Function


    <DataObjectMethod(DataObjectMethodType.Delete)>
    Public Shared Function DeleteUserOptionByUserID(ByVal userID As Integer) As Boolean
        Dim result As Boolean = SiteProvider.GeneralData.DeleteUserOptionByUserID(userID)

        'Invalidate the cache
        PurgeCacheItems("userOption_UserID" & userID.ToString)
        ' Every "userOption_ID" entry is dropped, because those keys do not record which user owns
        ' an option.
        PurgeCacheItems("userOption_ID")

        Return result
    End Function
#End Region

End Class
