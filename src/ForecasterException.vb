' An application-specific exception whose three constructors pass their arguments unchanged to
' ApplicationException's matching constructors.
Option Strict On
Imports System

Public Class ForecasterException
   Inherits ApplicationException

   Public Sub New()
      MyBase.New()
   End Sub

   Public Sub New(ByVal Message As String)
      MyBase.New(Message)
   End Sub

   Public Sub New(ByVal message As String, ByVal innerEx As Exception)
      MyBase.New(message, innerEx)
   End Sub

End Class
