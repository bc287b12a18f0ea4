Imports System.ComponentModel

''' <summary>
''' One asset's ranking for a year. It keeps a default rank, an assigned rank, a pending rank and an
''' edited rank, plus a sort index. Ordering depends on the shared
''' ModuleSourceRankGUI.RankSortTarget, and IEditableObject support snapshots property values so
''' that a bound grid can roll edits back.
''' </summary>
Public Class SourceRank
    Implements IEditableObject, IComparable

    Private m_Year As Integer
    Private m_Asset As Object
    Private m_AssetTitle As String
    Private m_DefaultRank As Decimal
    Private m_AssignedRank As Decimal
    Private m_PendingRank As Decimal
    Private m_EditedRank As Decimal
    Private m_DefaultSortIndex As Decimal


    ''' <summary>
    ''' Maps each PropertyDescriptor to its value at BeginEdit time; it is Nothing whenever no edit
    ''' is in progress.
    ''' </summary>
    Private m_OriginalData As System.Collections.Hashtable
    Private m_Editing As Boolean
    Private m_IsAddNew As Boolean

    ''' <summary>
    ''' Compares by whichever field the shared RankSortTarget selects, so every comparison in one
    ''' sort must run under the same target. For example, under InvestFirmRank a DefaultRank of 2
    ''' against 5 gives a negative result. A non-SourceRank argument, or a target not listed here,
    ''' falls through to the ArgumentException.
    ''' </summary>
    Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim TheObjectB As SourceRank

        If TypeOf obj Is SourceRank Then
            TheObjectB = CType(obj, SourceRank)

            Select Case ModuleSourceRankGUI.RankSortTarget
                Case Constants.SortTarget.InvestFirmRank
                    Return Me.m_DefaultRank.CompareTo(TheObjectB.m_DefaultRank)
                Case Constants.SortTarget.Rank
                    Return Me.m_EditedRank.CompareTo(TheObjectB.m_EditedRank)
                Case Constants.SortTarget.DefaultSortIndex
                    Return Me.m_DefaultSortIndex.CompareTo(TheObjectB.m_DefaultSortIndex)
                Case Constants.SortTarget.AlphaName
                    ' Nothing converts to 0 for an Integer, so under AlphaName all items compare
                    ' as equal.
                    Return Nothing ' this will not occur:sorted in the conditional sort
            End Select
        End If
        Throw New ArgumentException("CompareTo() object parameter is not a correct SourceRank")
    End Function
    Public Sub New()
        ' Instantiate new blank as asset ready to be set
        m_Asset = Nothing
        m_Editing = False
        m_IsAddNew = False
    End Sub
    ''' <summary>
    ''' The Integer ranks widen to Decimal. Pending and edited rank both start equal to the assigned
    ''' rank.
    ''' </summary>
    Public Sub New(ByVal Year As Integer, ByRef Asset As Object, Optional ByVal AssetTitle As String = "", _
                   Optional ByVal DefaultRank As Integer = 0, Optional ByVal AssignedRank As Integer = 0)
        m_Asset = Nothing
        m_Editing = False
        m_IsAddNew = False

        With Me
            .m_Year = Year
            .m_Asset = Asset
            .m_AssetTitle = AssetTitle
            .m_DefaultRank = DefaultRank
            .m_AssignedRank = AssignedRank
            .m_PendingRank = AssignedRank
            .m_EditedRank = AssignedRank
        End With
    End Sub

#Region " Properties "
    ''' <summary>
    ''' Reads and writes only the edited rank, so edits made through this property leave
    ''' AssignedRank and PendingRank unchanged.
    ''' </summary>
    <Browsable(True)> _
    Public Property Rank() As Decimal
        Get
            Return Me.m_EditedRank
        End Get
        Set(ByVal Value As Decimal)
            Me.m_EditedRank = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Year() As Integer
        Get
            Return Me.m_Year
        End Get
        Set(ByVal Value As Integer)
            Me.m_Year = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Asset() As Object
        Get
            ' Lazily resolves the asset from its title and caches it. If the lookup yields
            ' Nothing, it is attempted again on the next read.
            If Me.m_Asset Is Nothing Then
                Me.m_Asset = objectRoutines.ReturnNamedObject(Me.m_AssetTitle)
            End If
            Return Me.m_Asset
        End Get
        Set(ByVal Value As Object)
            Me.m_Asset = Value
        End Set
    End Property

    <Browsable(True)> _
    Public Property AssetTitle() As String
        Get
            Return Me.m_AssetTitle
        End Get
        Set(ByVal Value As String)
            Me.m_AssetTitle = Value
        End Set
    End Property
    <Browsable(True)> _
    Public Property DefaultRank() As Decimal
        Get
            Return Me.m_DefaultRank
        End Get
        Set(ByVal Value As Decimal)
            Me.m_DefaultRank = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property AssignedRank() As Decimal
        Get
            Return Me.m_AssignedRank
        End Get
        Set(ByVal Value As Decimal)
            Me.m_AssignedRank = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property PendingRank() As Decimal
        Get
            Return Me.m_PendingRank
        End Get
        Set(ByVal Value As Decimal)
            Me.m_PendingRank = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property DefaultSortIndex As Decimal
        Get
            Return Me.m_DefaultSortIndex
        End Get
        Set(value As Decimal)
            Me.m_DefaultSortIndex = value
        End Set
    End Property


#End Region

#Region " IEditableObject implementation for Editable components "

    Public Event CancelAddNew(ByVal sender As SourceRank, ByVal Remove As Boolean)

    ''' <summary>
    ''' Repeated calls while an edit is open are ignored, so the snapshot always reflects the state
    ''' at the first call. TypeDescriptor.GetProperties returns non-browsable properties too, so
    ''' Asset is read here and may trigger its lazy lookup.
    ''' </summary>
    Public Sub BeginEdit() Implements IEditableObject.BeginEdit
        ' See if begin edit has already begun
        Dim prop As PropertyDescriptor
        If Not m_Editing Then
            m_Editing = True
            m_OriginalData = New System.Collections.Hashtable
            ' Save the original data
            For Each prop In TypeDescriptor.GetProperties(Me)
                m_OriginalData.Add(prop, prop.GetValue(Me))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Commits by discarding the snapshot. Rows flagged as add-new first raise CancelAddNew with
    ''' Remove False.
    ''' </summary>
    Public Sub EndEdit() Implements IEditableObject.EndEdit
        If m_Editing Then
            ' clean up variables
            If m_IsAddNew Then
                RaiseEvent CancelAddNew(Me, False)
            End If
            m_OriginalData = Nothing
            m_Editing = False
        End If
    End Sub

    Public Sub CancelEdit() Implements IEditableObject.CancelEdit
        If m_Editing Then
            Dim prop As PropertyDescriptor
            Dim Entry As DictionaryEntry

            ' Add-new rows only raise CancelAddNew with Remove True and return, so no values are
            ' restored and m_Editing stays True.
            If m_IsAddNew Then
                RaiseEvent CancelAddNew(Me, True)
                Return
            End If

            ' Roll back changes
            For Each Entry In m_OriginalData
                prop = CType(Entry.Key, PropertyDescriptor)
                prop.SetValue(Me, Entry.Value)
            Next
            m_OriginalData = Nothing
            m_Editing = False
        End If
    End Sub
#End Region


End Class
