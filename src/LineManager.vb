Imports System.Windows.Forms

Public Class LineManager
   Private m_DataGrid As DataGridView = Nothing
   ''' <summary>
   ''' Cached rows of m_DataGrid, set only in the DataGrid setter alongside it, so Add can use it
   ''' whenever m_DataGrid is set.
   ''' </summary>
   Private m_DataGridRows As DataGridViewRowCollection = Nothing
   Private m_PrintArrayList As ArrayList = Nothing
   Private m_UseExcelManager As Boolean = False


   ' Properties
   Public Property UseExcelManager() As Boolean
      Get
         Return m_UseExcelManager
      End Get
      Set(ByVal value As Boolean)
         m_UseExcelManager = value
      End Set
   End Property

   Public Property DataGrid() As DataGridView
      Get
         Return m_DataGrid
      End Get
      Set(ByVal value As DataGridView)
         m_DataGrid = value
         ' Rows is cached here, so value must not be Nothing.
         m_DataGridRows = value.Rows
      End Set
   End Property

   Public Property PrintArrayList() As ArrayList
      Get
         Return m_PrintArrayList
      End Get
      Set(ByVal value As ArrayList)
         m_PrintArrayList = value
      End Set
   End Property


   ' Methods
   Public Sub Add(ByVal Token1 As String, ByVal Token2 As String)
      ' Each of the three outputs is checked separately, so one call sends the same pair to every
      ' enabled target and does nothing if none is set.
      If m_DataGrid IsNot Nothing Then
         ' The two tokens fill the first two cells of a new row.
         m_DataGridRows.Add(Token1, Token2)
      End If
      If m_PrintArrayList IsNot Nothing Then
         ' Kept as one tab-joined line, e.g. "A" and "B" give "A", a tab, then "B".
         m_PrintArrayList.Add(Token1 & vbTab & Token2)
      End If
      If m_UseExcelManager Then
         ' ExportManager.ExcelManager must already be opened.
         ExportManager.ExcelManager.WriteToCells(Token1, Token2)
      End If
   End Sub

End Class
