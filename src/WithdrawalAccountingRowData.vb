' Holds one label-and-value pair as two strings, set together by the constructor and changeable
' afterwards through Item and Value. Neither is validated, so either may be Nothing or empty.
Option Strict On
Option Explicit On


Public Class WithdrawalAccountingRowData

    ' --------------------------------------------------------------------------------------------------------------------------------------------------------
    ' An object used to initialize and hold the labels in the column 
    ' --------------------------------------------------------------------------------------------------------------------------------------------------------

    Private cItem As String
    Private cValue As String

    Public Property Item() As String
        Get
            Return cItem
        End Get
        Set(ByVal value As String)
            cItem = value
        End Set
    End Property
    Public Property Value() As String
        Get
            Return cValue
        End Get
        Set(ByVal value As String)
            cValue = value
        End Set
    End Property
    ' --------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Constructor
    ' --------------------------------------------------------------
    Public Sub New(ByVal xItem As String, ByVal xValue As String)
        ' The constructor writes the backing fields directly, so logic added to the property
        ' setters would not run for the initial values.
        cItem = xItem
        cValue = xValue
    End Sub
End Class
