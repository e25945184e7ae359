Imports GALRAZO

''' <summary>
''' Runs a report procedure as a report window does, found by name in the program's assembly: fresh
''' labels, list, progress bar and footer, the filters given as index, value pairs (the others
''' Filler), the stop flag cleared. Keeps the labels and the footer of the last run.
''' </summary>
Public Class ReportRunner
    ''' <summary>The labels of the last run, by parameter name.</summary>
    Public Labels As Dictionary(Of String, Windows.Forms.Label)
    ''' <summary>The footer totals of the last run.</summary>
    Public Footer() As String
    ''' <summary>Values for other parameters by name, used unless a run gives its own.</summary>
    Public ReadOnly Defaults As New Dictionary(Of String, Object)
    Private ReadOnly Filler As Object, Count As Integer, FooterCells As Integer, LabelsOnly As Boolean

    ''' <param name="Filler">The value of the filters a run does not set.</param>
    ''' <param name="Count">The number of filters.</param>
    ''' <param name="FooterCells">The number of footer cells.</param>
    ''' <param name="LabelsOnly">Only Label parameters get a label; other unnamed ones get their default.</param>
    ''' <param name="Kind">If given, the master type of a grouped report (NewMasterType) a run does not set.</param>
    Public Sub New(Optional ByVal Filler As Object = "N", Optional ByVal Count As Integer = 30, Optional ByVal FooterCells As Integer = 50, Optional ByVal LabelsOnly As Boolean = False, Optional ByVal Kind As String = Nothing)
        Me.Filler = Filler : Me.Count = Count : Me.FooterCells = FooterCells : Me.LabelsOnly = LabelsOnly
        If Kind IsNot Nothing Then Defaults("NewMasterType") = Kind : Defaults("newmastertype") = Kind
    End Sub

    ''' <summary>
    ''' Runs report Proc of class Cls. Filters are index, value pairs; a String key instead gives:
    ''' "Columns" the columns to add to the list first (as a window does before some reports),
    ''' "Kind" the master type of a grouped report (NewMasterType), "Stop" a stop asked for before
    ''' the load starts, any other the value of that
    ''' parameter by name. Returns the filled list.
    ''' </summary>
    Public Function Run(ByVal Cls As String, ByVal Proc As String, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        Dim Reports As Type = GetType(AppGlobals).Assembly.GetType("GALRAZO." & Cls, True)
        Dim M As Reflection.MethodInfo = Reports.GetMethod(Proc)
        Dim RF As New ArrayList(Enumerable.Repeat(Of Object)(Filler, Count).ToArray())
        Dim Named As New Dictionary(Of String, Object)(Defaults)
        Dim List As New Windows.Forms.ListView
        For i As Integer = 0 To Filters.Length - 1 Step 2
            If TypeOf Filters(i) Is String Then
                Select Case CStr(Filters(i))
                    Case "Columns"
                        For Each C As String In Filters(i + 1)
                            List.Columns.Add(C)
                        Next
                    Case "Kind" : Named("NewMasterType") = Filters(i + 1) : Named("newmastertype") = Filters(i + 1)
                    Case Else : Named(Filters(i)) = Filters(i + 1)
                End Select
            Else
                RF(Filters(i)) = Filters(i + 1)
            End If
        Next
        Dim Ps() As Reflection.ParameterInfo = M.GetParameters()
        Dim Args(Ps.Length - 1) As Object
        Labels = New Dictionary(Of String, Windows.Forms.Label)
        For i As Integer = 0 To Ps.Length - 1
            Select Case Ps(i).Name
                Case "MastList" : Args(i) = List
                Case "PrgressBar" : Args(i) = New Windows.Forms.ProgressBar
                Case "ReportFilters" : Args(i) = RF
                Case "Throw_Total_Footer" : Args(i) = New String(FooterCells - 1) {}
                Case "SelectedMaster" : Args(i) = New String() {}
                Case "RefreshReport" : Args(i) = New Windows.Forms.CheckBox
                Case "ReportReload" : Args(i) = False
                Case Else
                    If Named.ContainsKey(Ps(i).Name) Then Args(i) = Named(Ps(i).Name) : Continue For
                    If LabelsOnly AndAlso Ps(i).ParameterType.GetElementType() IsNot GetType(Windows.Forms.Label) Then
                        If Ps(i).ParameterType.IsValueType Then Args(i) = Activator.CreateInstance(Ps(i).ParameterType)
                        Continue For
                    End If
                    Labels(Ps(i).Name) = New Windows.Forms.Label With {.Text = "old"}
                    Args(i) = Labels(Ps(i).Name)
            End Select
        Next
        AppGlobals.reportAbort = Named.ContainsKey("Stop")
        Try
            M.Invoke(Activator.CreateInstance(Reports), Args)
        Finally
            AppGlobals.reportAbort = False
        End Try
        Dim FI As Integer = Array.FindIndex(Ps, Function(P) P.Name = "Throw_Total_Footer")
        If FI >= 0 Then Footer = Args(FI)
        Return List
    End Function
End Class

''' <summary>Readers of a report's list.</summary>
Friend Module ReportLists
    ''' <summary>A row's cells up to the list's last column, joined by "|".</summary>
    Friend Function Row(ByVal List As Windows.Forms.ListView, ByVal Index As Integer) As String
        Return String.Join("|", List.Items(Index).SubItems.Cast(Of Windows.Forms.ListViewItem.ListViewSubItem).Take(List.Columns.Count).Select(Function(S) S.Text))
    End Function

    ''' <summary>The first row whose first cell is Text.</summary>
    Friend Function RowOf(ByVal List As Windows.Forms.ListView, ByVal Text As String) As String
        For i As Integer = 0 To List.Items.Count - 1
            If List.Items(i).Text = Text Then Return Row(List, i)
        Next
        Return Nothing
    End Function

    ''' <summary>All the rows, each as Row gives it.</summary>
    Friend Function Rows(ByVal List As Windows.Forms.ListView) As String()
        Return Enumerable.Range(0, List.Items.Count).Select(Function(i) Row(List, i)).ToArray()
    End Function

    ''' <summary>The column heads, joined by "|".</summary>
    Friend Function Columns(ByVal List As Windows.Forms.ListView) As String
        Return String.Join("|", List.Columns.Cast(Of Windows.Forms.ColumnHeader).Select(Function(C) C.Text))
    End Function
End Module
