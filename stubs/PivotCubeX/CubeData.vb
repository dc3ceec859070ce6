' Part of the PivotCubeX stand-in (see PivotCubeXControl.vb): the cube and map files. The control's
' own .yac (cube) and .zcd (map) formats belong to its maker, so the stand-in reads and writes plain
' text forms of its own:
'
'   cube (.yac)                          map (.zcd): the layout and the cube it was made on
'     PivotCubeX cube                      PivotCubeX view
'     Dimensions=Region,Product,Year       Rows=Region,Product
'     Measures=Sales,Units                 Columns=Year
'     Rows=Region        (optional)        Measures=Sales
'     Columns=Year       (optional)        PivotCubeX cube
'     East,Widgets,2023,1200,40            ... (the cube lines as above)
'
' Each fact line holds the dimension values and then the measure values, comma separated; a value
' holding a comma or a quote is quoted as in CSV. A blank measure value is no value. Lines starting
' with # are comments.
Imports System.Globalization
Imports System.Text

''' <summary>The facts of a cube: dimension and measure names and one row of values a fact.</summary>
Friend Class CubeData
    Public Const Signature As String = "PivotCubeX cube"
    Public ReadOnly Dimensions As New List(Of String)
    Public ReadOnly Measures As New List(Of String)
    Public ReadOnly Keys As New List(Of String())
    Public ReadOnly Values As New List(Of Double())
    Public ReadOnly DefaultRows As New List(Of String)
    Public ReadOnly DefaultColumns As New List(Of String)

    ''' <summary>Reads a cube from its first line on; the error texts are the control's own.</summary>
    Public Shared Function Read(ByVal reader As TextReader) As CubeData
        Dim cube As New CubeData
        Dim strLine As String = reader.ReadLine()
        If strLine Is Nothing OrElse strLine.Trim() <> Signature Then
            Throw New InvalidDataException("Not a PivotCubeX cube file.")
        End If
        strLine = reader.ReadLine()
        Do While strLine IsNot Nothing
            If strLine.Trim() <> "" AndAlso Not strLine.StartsWith("#") Then
                Dim intEq As Integer = strLine.IndexOf("="c)
                Dim strKey As String = If(intEq > 0, strLine.Substring(0, intEq).Trim(), "")
                Select Case strKey
                    Case "Dimensions" : cube.Dimensions.AddRange(SplitLine(strLine.Substring(intEq + 1)))
                    Case "Measures" : cube.Measures.AddRange(SplitLine(strLine.Substring(intEq + 1)))
                    Case "Rows" : cube.DefaultRows.AddRange(SplitLine(strLine.Substring(intEq + 1)))
                    Case "Columns" : cube.DefaultColumns.AddRange(SplitLine(strLine.Substring(intEq + 1)))
                    Case Else
                        cube.AddFact(SplitLine(strLine))
                End Select
            End If
            strLine = reader.ReadLine()
        Loop
        If cube.Dimensions.Count = 0 Then Throw New InvalidDataException(Language.Text("pvCubeErr9", "You must set at least ONE dimension"))
        If cube.Measures.Count = 0 Then Throw New InvalidDataException(Language.Text("pvCubeErr8", "You must set at least ONE measure"))
        Return cube
    End Function

    Private Sub AddFact(ByVal fields As List(Of String))
        If Dimensions.Count = 0 OrElse Measures.Count = 0 OrElse fields.Count <> Dimensions.Count + Measures.Count Then
            Throw New InvalidDataException(Language.Text("pvCubeErr1", "Could not load dimension data!"))
        End If
        Dim dblValues(Measures.Count - 1) As Double
        For i As Integer = 0 To Measures.Count - 1
            Dim strValue As String = fields(Dimensions.Count + i).Trim()
            If strValue = "" Then
                dblValues(i) = Double.NaN
            ElseIf Not Double.TryParse(strValue, NumberStyles.Float, CultureInfo.InvariantCulture, dblValues(i)) Then
                Throw New InvalidDataException(Language.Text("pvCubeErr2", "Could not load measure data!"))
            End If
        Next
        Keys.Add(fields.GetRange(0, Dimensions.Count).ToArray())
        Values.Add(dblValues)
    End Sub

    Public Sub Write(ByVal writer As TextWriter)
        writer.WriteLine(Signature)
        writer.WriteLine("Dimensions=" & JoinLine(Dimensions))
        writer.WriteLine("Measures=" & JoinLine(Measures))
        For i As Integer = 0 To Keys.Count - 1
            Dim fields As New List(Of String)(Keys(i))
            For Each dblValue As Double In Values(i)
                fields.Add(If(Double.IsNaN(dblValue), "", dblValue.ToString("R", CultureInfo.InvariantCulture)))
            Next
            writer.WriteLine(JoinLine(fields))
        Next
    End Sub

    ''' <summary>Splits one comma separated line; quoted values may hold commas and doubled quotes.</summary>
    Public Shared Function SplitLine(ByVal strLine As String) As List(Of String)
        Dim fields As New List(Of String)
        Dim sb As New StringBuilder
        Dim blnQuoted As Boolean = False
        Dim i As Integer = 0
        Do While i < strLine.Length
            Dim c As Char = strLine(i)
            If blnQuoted Then
                If c = """"c AndAlso i + 1 < strLine.Length AndAlso strLine(i + 1) = """"c Then
                    sb.Append(c) : i += 1
                ElseIf c = """"c Then
                    blnQuoted = False
                Else
                    sb.Append(c)
                End If
            ElseIf c = """"c Then
                blnQuoted = True
            ElseIf c = ","c Then
                fields.Add(sb.ToString()) : sb.Length = 0
            Else
                sb.Append(c)
            End If
            i += 1
        Loop
        fields.Add(sb.ToString())
        Return fields
    End Function

    Public Shared Function JoinLine(ByVal fields As IEnumerable(Of String)) As String
        Dim parts As New List(Of String)
        For Each strField As String In fields
            If strField.IndexOfAny(New Char() {","c, """"c}) >= 0 Then
                parts.Add("""" & strField.Replace("""", """""") & """")
            Else
                parts.Add(strField)
            End If
        Next
        Return String.Join(",", parts.ToArray())
    End Function
End Class

''' <summary>
''' The map (slice) of a cube: the dimensions laid out on the rows and on the columns, in level
''' order, and the measures shown. Dimensions on neither stay on the dimension toolbar.
''' </summary>
Public Class PivotMap
    Friend ReadOnly RowDimensions As New List(Of String)
    Friend ReadOnly ColumnDimensions As New List(Of String)
    Friend ReadOnly VisibleMeasures As New List(Of String)
    Friend Const Signature As String = "PivotCubeX view"
    Private mblnAutoExpand As Boolean

    Public ReadOnly Property RowLevelCount() As Integer
        Get
            Return RowDimensions.Count
        End Get
    End Property

    Public ReadOnly Property ColumnLevelCount() As Integer
        Get
            Return ColumnDimensions.Count
        End Get
    End Property

    ''' <summary>Shows every level of the headers expanded; the stand-in always shows all levels.</summary>
    Public Property AutoExpand() As Boolean
        Get
            Return mblnAutoExpand
        End Get
        Set(ByVal value As Boolean)
            mblnAutoExpand = value
        End Set
    End Property

    ''' <summary>The map a cube opens with: its own Rows/Columns lines, else its first two dimensions.</summary>
    Friend Sub SetDefault(ByVal cube As CubeData)
        RowDimensions.Clear() : ColumnDimensions.Clear() : VisibleMeasures.Clear()
        If cube.DefaultRows.Count > 0 OrElse cube.DefaultColumns.Count > 0 Then
            RowDimensions.AddRange(cube.DefaultRows.Where(Function(d) cube.Dimensions.Contains(d)))
            ColumnDimensions.AddRange(cube.DefaultColumns.Where(Function(d) cube.Dimensions.Contains(d) AndAlso Not RowDimensions.Contains(d)))
        Else
            RowDimensions.Add(cube.Dimensions(0))
            If cube.Dimensions.Count > 1 Then ColumnDimensions.Add(cube.Dimensions(1))
        End If
        VisibleMeasures.AddRange(cube.Measures)
    End Sub

    Friend Sub Write(ByVal writer As TextWriter)
        writer.WriteLine(Signature)
        writer.WriteLine("Rows=" & CubeData.JoinLine(RowDimensions))
        writer.WriteLine("Columns=" & CubeData.JoinLine(ColumnDimensions))
        writer.WriteLine("Measures=" & CubeData.JoinLine(VisibleMeasures))
    End Sub

    ''' <summary>Reads a map file: its layout lines, then the cube it was made on.</summary>
    Friend Function Read(ByVal reader As TextReader) As CubeData
        Dim strLine As String = reader.ReadLine()
        If strLine Is Nothing OrElse strLine.Trim() <> Signature Then
            Throw New InvalidDataException("Not a PivotCubeX map file.")
        End If
        Dim rows As New List(Of String), cols As New List(Of String), measures As New List(Of String)
        Do
            strLine = reader.ReadLine()
            If strLine Is Nothing OrElse strLine.Trim() = CubeData.Signature Then Exit Do
            Dim intEq As Integer = strLine.IndexOf("="c)
            If intEq < 0 Then Continue Do
            Dim values As List(Of String) = CubeData.SplitLine(strLine.Substring(intEq + 1))
            values.RemoveAll(Function(v) v = "")
            Select Case strLine.Substring(0, intEq).Trim()
                Case "Rows" : rows = values
                Case "Columns" : cols = values
                Case "Measures" : measures = values
            End Select
        Loop
        Dim cube As CubeData = CubeData.Read(New StringReader(CubeData.Signature & vbCrLf & reader.ReadToEnd()))
        RowDimensions.Clear() : ColumnDimensions.Clear() : VisibleMeasures.Clear()
        RowDimensions.AddRange(rows.Where(Function(d) cube.Dimensions.Contains(d)))
        ColumnDimensions.AddRange(cols.Where(Function(d) cube.Dimensions.Contains(d) AndAlso Not RowDimensions.Contains(d)))
        VisibleMeasures.AddRange(measures.Where(Function(m) cube.Measures.Contains(m)))
        If VisibleMeasures.Count = 0 Then VisibleMeasures.AddRange(cube.Measures)
        Return cube
    End Function
End Class
