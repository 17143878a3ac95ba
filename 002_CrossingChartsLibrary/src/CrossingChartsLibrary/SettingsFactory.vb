Imports System.ComponentModel
Imports System.IO.Compression

Namespace CrossingChartsLibrary

  ' To serialize or deserialize the settings of an instance of CrossingCharts.
  Public Class SettingsFactory
    ''' <summary>
    ''' The chart read by m_Collect and GetCode and written by Apply; it is fixed by the
    ''' constructor.
    ''' </summary>
    Private _chart As CrossingCharts

    ''' <summary>
    ''' Source text built up by m_SaveSetting alongside the XML in s; m_Collect clears it at the
    ''' start of each pass.
    ''' </summary>
    Private code As String
    ''' <summary>
    ''' lang, term and newKW are assigned only in GetCode; a GetSettings call keeps whatever values
    ''' were last set and builds code text that it never returns.
    ''' </summary>
    Private lang As CODE_LANGUAGE
    Private term As String
    Private newKW As String

    ' Xml settings code
    Private s As String

    ' -----------------------------------------------------------------------------------

    ' Create a settings object to work with the parameter instance of a CrossingCharts
    Public Sub New(ByVal chart As CrossingCharts)
      _chart = chart
    End Sub

    ' -----------------------------------------------------------------------------------

    Private Function m_WriteDateTime(d As DateTime) As String
      ' Writes a VB date literal in month/day/year order, or for C# a DateTime of year, month and
      ' day; the time of day is dropped.
      If lang = CODE_LANGUAGE.CSHARP Then Return "new DateTime(" & d.Year & ", " & d.Month & ", " & d.Day & ")"
      Return "#" & d.Month & "/" & d.Day & "/" & d.Year & "#"
    End Function

    ''' <summary>
    ''' The Object and Double overloads go through ToString into the String overload, which turns
    ''' each comma into a dot, so a value printed as 2,5 under a comma-decimal culture becomes the
    ''' literal 2.5; Val in m_ReadObject reads the dot form back whatever the culture.
    ''' </summary>
    Private Function m_WriteNumber(s As Object) As String
      Return m_WriteNumber(s.ToString())
    End Function

    Private Function m_WriteNumber(s As Double) As String
      Return m_WriteNumber(s.ToString())
    End Function

    Private Function m_WriteNumber(s As String) As String
      Return s.Replace(",", ".")
    End Function

    ''' <summary>
    ''' Appends one value to both s and code and recurses for collections; name is the property name
    ''' at top level and empty for nested values, and arrayPropName is the target written in front
    ''' of ".Add(" when the value is an ArrayList.
    ''' </summary>
    Private Sub m_SaveSetting(name As String, type As Type, obj As Object, arrayPropName As String)
      If obj Is Nothing Then
        s &= "  <item type=""Nothing"" />"
        code &= IIf(lang = CODE_LANGUAGE.VBNET, "Nothing", "null")
        Exit Sub
      End If

      ' An unnamed nested array is tagged "array", the element name that m_ReadItems looks for
      ' when reading it back.
      If (name = "") And IsArray(obj) Then name = "array"

      ' A non-empty name marks a top-level property: the tag is opened and an assignment is
      ' started; nested calls leave both out so their value is spliced inline into the caller's
      ' initializer or Add call.
      If (name <> "") Then
        s &= "<" & name
        code &= IIf(lang = CODE_LANGUAGE.VBNET, "  ." & name & " =", "chart." & name & " =")
      End If

      ' Matches generic lists, whose Type.Name starts with "List" (for example "List`1"); the
      ' count attribute lets the reader size the result, and each element is recursed with an
      ' empty name so it becomes an <item> child.
      If type.Name.Length >= 4 AndAlso type.Name.Substring(0, 4) = "List" Then
        Dim list As IList = obj
        Dim c As Integer = list.Count
        s &= " type=""" & type.Name & """ count=""" & c & """>" & vbCrLf

        If lang = CODE_LANGUAGE.VBNET Then
          ' The element type is the list's generic argument, so an empty list is written too.
          code &= " " & newKW & " List(Of " & type.GetGenericArguments()(0).Name & ")"
        Else
          code &= " " & newKW & " List<" & type.GetGenericArguments()(0).Name & ">()"
        End If
        code &= " {"
        For i As Integer = 1 To c
          Dim o As Object = obj(i - 1)
          If i > 1 Then code &= ", "
          If o Is Nothing Then
            m_SaveSetting("", Nothing, Nothing, name)
          Else
            m_SaveSetting("", o.[GetType](), obj(i - 1), name)
          End If
        Next
        code &= "}" & term & vbCrLf
        If name <> "" Then
          s &= "</" & name & ">" & vbCrLf
        End If

      ElseIf IsArray(obj) Then
        ' Arrays record their element count, and m_Apply uses it to size the typed array it
        ' rebuilds.
        Dim c = DirectCast(obj, Array).Length
        s &= " type=""" & type.Name & """ count=""" & c & """>" & vbCrLf

        If lang = CODE_LANGUAGE.VBNET Then
          ' For example "Pen[]" becomes "New Pen()" in VB, while C# keeps "new Pen[]".
          code &= " " & newKW & " " + type.Name.Replace("[]", "()")
        Else
          code &= " " & newKW & " " & type.Name
        End If
        code &= " {"
        ' For an array of ArrayLists the initializer holds only empty ArrayList placeholders;
        ' their contents are written by the separate statements emitted after the initializer.
        If type.Name = "ArrayList[]" Then
          For i As Integer = 1 To c
            If i > 1 Then code &= ", "
            If lang = CODE_LANGUAGE.VBNET Then
              code &= newKW & " ArrayList()"
            Else
              code &= newKW & " ArrayList()"
            End If
          Next
        Else
          For i As Integer = 1 To c
            Dim o As Object = obj(i - 1)
            If i > 1 Then code &= ", "
            If o Is Nothing Then
              m_SaveSetting("", Nothing, Nothing, name)
            Else
              m_SaveSetting("", o.[GetType](), obj(i - 1), name)
            End If
          Next
        End If
        code &= "}" & term & vbCrLf
        ' Second pass over ArrayList[]: each slot is replaced with a fresh ArrayList, and its
        ' items are added by the recursive call below, which also writes the slot's XML.
        If type.Name = "ArrayList[]" Then
          For i As Integer = 1 To c
            Dim o As Object = obj(i - 1)
            If lang = CODE_LANGUAGE.VBNET Then
              code &= "  ." & name & "(" & i - 1 & ") = " & newKW & " ArrayList()" & term & vbCrLf
            Else
              code &= "chart." & name & "[" & i - 1 & "] = " & newKW & " ArrayList()" & term & vbCrLf
            End If
            If o Is Nothing Then
              m_SaveSetting("", Nothing, Nothing, name)
            Else
              ' Passing name(i), or name[i] in C#, makes the nested ArrayList emit
              ' ".name(i).Add(...)" lines.
              m_SaveSetting("", o.[GetType](), obj(i - 1), name & If(lang = CODE_LANGUAGE.VBNET, "(" & i - 1 & ")", "[" & i - 1 & "]"))
            End If
          Next
        End If
        If name <> "" Then
          s &= "</" & name & ">" & vbCrLf
        End If

      ElseIf type.Name = "ArrayList" Then
        ' An ArrayList gets an <array> wrapper that m_ReadObject reads back through
        ' m_ReadItems("array"), and each element becomes its own Add statement on arrayPropName
        ' rather than part of an initializer.
        Dim c = DirectCast(obj, ArrayList).Count
        s &= "<array type=""ArrayList"" count=""" & c & """>" & vbCrLf
        For i As Integer = 1 To c
          code &= IIf(lang = CODE_LANGUAGE.VBNET, "  ." & arrayPropName & ".Add(", "chart." & arrayPropName & ".Add(")
          Dim o As [Object] = obj(i - 1)
          If o Is Nothing Then
            m_SaveSetting("", Nothing, Nothing, arrayPropName)
          Else
            m_SaveSetting("", o.[GetType](), obj(i - 1), arrayPropName)
          End If
          code &= ")" & term & vbCrLf
        Next
        s &= "</array>" & vbCrLf
      Else
        ' Scalars close the tag opened above, or open an <item> when nested; every case adds a
        ' type attribute that m_ReadObject switches on.
        If name = "" Then s &= "  <item"
        Select Case type.Name
          Case "Pen"
            Dim p = DirectCast(obj, Pen)
            ' Colors are stored as the signed ARGB integer from ToArgb, which Color.FromArgb
            ' restores exactly.
            s &= " type=""" & type.Name & """ color=""" & p.Color.ToArgb & """ width=""" & p.Width & """"
            code &= newKW & " Pen(Color.FromArgb(" & CType(obj, Pen).Color.ToArgb() & "), " & CType(obj, Pen).Width & ")"
          Case "Font"
            Dim v = DirectCast(obj, Font)
            s &= " type=""" & type.Name & """ family=""" & v.FontFamily.Name + """ size=""" & m_WriteNumber(v.Size) & """"
            code &= newKW & " Font(""" & v.FontFamily.Name + """, " & m_WriteNumber(v.Size) & ")"
          Case "String"
            ' Only the XML copy is escaped; the code copy puts the raw text between quotes.
            s &= " type=""" & type.Name & """ value=""" & Security.SecurityElement.Escape(obj.ToString()) & """"
            code &= """" & obj.ToString() & """"
          Case "Integer", "Long", "Int32", "Int64"
            s &= " type=""" & type.Name & """ value=""" & obj.ToString() & """"
            code &= obj.ToString()
          Case "Single", "Double"
            s &= " type=""" & type.Name & """ value=""" & obj.ToString().Replace(",", ".") & """"
            code &= m_WriteNumber(obj.ToString())
          Case "Boolean"
            s &= " type=""" & type.Name & """"
            If DirectCast(obj, Boolean) Then
              ' Booleans are stored as -1 and 0, and m_ReadObject treats only "-1" as True.
              s &= " value=""-1"""
              code &= IIf(lang = CODE_LANGUAGE.VBNET, "True", "true")
            Else
              s &= " value=""0"""
              code &= IIf(lang = CODE_LANGUAGE.VBNET, "False", "false")
            End If
          Case "Size"
            Dim sz = DirectCast(obj, Size)
            s &= " type=""" & type.Name & """ width=""" & sz.Width & """ height=""" & sz.Height & """"
            code &= newKW & " Size(" & m_WriteNumber(sz.Width) & "," & m_WriteNumber(sz.Height) & ")"
          Case "Rectangle"
            Dim r = DirectCast(obj, Rectangle)
            s &= " type=""" & type.Name & """ left=""" & r.Left & """ top=""" & r.Top & """ width=""" & r.Width & """ height=""" & r.Height & """"
            code &= newKW & " Rectangle(" & m_WriteNumber(r.Left) & "," & m_WriteNumber(r.Top) & "," & m_WriteNumber(r.Width) & "," & m_WriteNumber(r.Height) & ")"
          Case "Bitmap"
            Dim b As Bitmap = obj, m = New IO.MemoryStream
            b.Save(m, System.Drawing.Imaging.ImageFormat.Png)
            s &= " type=""" & type.Name & """ src=""" + Convert.ToBase64String(m.GetBuffer()) & """"
            code &= newKW & IIf(lang = CODE_LANGUAGE.VBNET, " Bitmap() ' TODO: add code to load bitmap content", " Bitmap() /* TODO: add code to load bitmap content */")
          Case "DateTime"
            Dim v As DateTime = obj
            ' Twelve digits, two each for year, month, day, hour, minute and second; on reading,
            ' the two-digit year is widened with the invariant calendar's ToFourDigitYear.
            s &= " type=""" & type.Name & """ value=""" & v.ToString("yyMMddHHmmss") & """"
            code &= m_WriteDateTime(v)
          Case "SolidBrush"
            s &= " type=""" & type.Name & """ color=""" & CType(obj, SolidBrush).Color.ToArgb() & """"
            code &= newKW & " SolidBrush(Color.FromArgb(" & CType(obj, SolidBrush).Color.ToArgb() & "))"
          Case "Color"
            s &= " type=""" & type.Name & """ color=""" & CType(obj, Color).ToArgb() & """"
            code &= "Color.FromArgb(" & CType(obj, Color).ToArgb & ")"
          Case Else
            ' POSSIBLE UNSUPPORTED TYPE !!!
            If obj IsNot Nothing AndAlso ((Left(obj.[GetType]().ToString(), 14) = "CrossingCharts") Or (Left(obj.[GetType]().ToString(), 6) = "System")) Then
              s &= " type=""Integer"" value=""" & Integer.Parse(obj) & """"
              code &= obj.[GetType]().Name & "." & obj.ToString()
            End If
        End Select
        s &= " />" & vbCrLf
        ' Only top-level assignments end a statement; nested values sit inside an initializer or
        ' Add call that its caller terminates.
        If name <> "" Then code &= term & vbCrLf
      End If
    End Sub

    ' -----------------------------------------------------------------------------------

    Private Sub m_Collect(ByVal discardData As Boolean)
      ' A freshly constructed chart supplies the default value of each property for comparison.
      Dim default_obj As CrossingCharts = New CrossingCharts()

      Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(_chart)
      Dim pdc_def As PropertyDescriptorCollection = TypeDescriptor.GetProperties(default_obj)
      ' Sort orders properties by name, so the XML and the generated statements come out
      ' alphabetically.
      pdc = pdc.Sort()
      s = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>" & vbCrLf & "<settings>" & vbCrLf
      code = ""
      ' Properties excluded from every pass; Series is added only when data is to be discarded.
      Dim discardProperties As New ArrayList
      discardProperties.Add("Settings")
      discardProperties.Add("Image")
      If discardData Then discardProperties.Add("Series")
      discardProperties.Add("Width")
      discardProperties.Add("Height")
      discardProperties.Add("Top")
      discardProperties.Add("Left")
      discardProperties.Add("AutoRefresh")
      discardProperties.Add("ChartInnerRectangle")

      For Each pd As PropertyDescriptor In pdc
        ' Kept only if writable, of a serializable type, declared on CrossingCharts itself and not
        ' excluded.
        If Not pd.IsReadOnly() And pd.PropertyType.IsSerializable And pd.ComponentType.Name = "CrossingCharts" And Not discardProperties.Contains(pd.Name) Then
          Dim value As Object = pd.GetValue(_chart)
          Dim bSave As Boolean = Not (value Is Nothing)
          ' Style filters: SeriesPictures, Gantt* and Gauge* properties are saved only in their
          ' matching style, and ItemsHighlight only for pie charts.
          If bSave Then bSave = pd.Name <> "SeriesBorderStyle"
          If bSave AndAlso Not _chart.Style = STYLE2D3D.STYLE2D_PICTURES Then bSave = pd.Name <> "SeriesPictures"
          If bSave AndAlso Not _chart.Style = STYLE2D3D.STYLE2D_GANTT Then bSave = pd.Name.Substring(0, 5) <> "Gantt"
          If bSave AndAlso Not _chart.Style = STYLE2D3D.STYLE2D_GAUGE Then bSave = pd.Name.Substring(0, 5) <> "Gauge"
          If bSave AndAlso Not _chart.IsPie Then bSave = pd.Name <> "ItemsHighlight"
          ' Tooltips are saved only when at least one entry in any list differs from "$$"; the
          ' inner Exit For just ends the scan of that list.
          If bSave AndAlso pd.Name = "HotSpotTooltips" Then
            bSave = False
            Dim tt As ArrayList() = pd.GetValue(_chart)
            For i = 1 To tt.Length
              For j = 1 To tt(i - 1).Count
                If tt(i - 1)(j - 1) <> "$$" Then
                  bSave = True
                  Exit For
                End If
              Next
            Next
          End If

          ' Check if property has its default value
          If bSave Then
            ' Linear search for the same-named default; a Nothing default always lets the value be
            ' saved, and for types that don't override Equals, such as arrays, only the same
            ' instance counts as equal.
            For Each pd_def As PropertyDescriptor In pdc_def
              If pd_def.Name = pd.Name Then
                Dim value_def As Object = pd_def.GetValue(default_obj)
                If value_def Is Nothing Then Exit For
                If value_def.Equals(value) Then
                  bSave = False
                  Exit For
                End If
              End If
            Next
          End If

          If bSave Then
            ' The runtime type is used rather than the declared one, so the type attribute names
            ' what is actually stored, such as Bitmap.
            m_SaveSetting(pd.Name, pd.GetValue(_chart).[GetType](), value, "")
          End If

        End If
      Next
      s &= "</settings>"

    End Sub


    ''' <summary>
    ''' Rebuilds one value from the element the reader is on, using its type attribute; an element
    ''' with no type yields Nothing.
    ''' </summary>
    Private Function m_ReadObject(ByVal xr As Xml.XmlTextReader) As Object
      Dim v As Object
      Dim t As String = xr.GetAttribute("type")
      If t IsNot Nothing Then
        Dim r As Object = Nothing ' Value attribute
        ' Each possible attribute is read into a local up front, with "Arial" as the family when
        ' none is given, so every case below can use whichever ones it needs.
        Dim ff As String = "Arial"
        Dim fs As Single = Nothing
        Dim color As Color
        Dim bf As Object = Nothing
        Dim width As Single = Nothing, height As Single = Nothing, top As Single = Nothing, left As Single = Nothing
        Dim bts As Byte() = Nothing

        ' Get type and properties list
        Dim x = xr.GetAttribute("family")
        If x IsNot Nothing Then ff = x
        x = xr.GetAttribute("size")
        ' Val always parses a dot as the decimal point, which matches the comma-to-dot rewriting
        ' on the writing side.
        If x IsNot Nothing Then fs = Val(x)
        x = xr.GetAttribute("color")
        ' The ARGB text is converted implicitly to an Integer for FromArgb.
        If x IsNot Nothing Then color = Color.FromArgb(x)
        x = xr.GetAttribute("width")
        If x IsNot Nothing Then width = x
        x = xr.GetAttribute("height")
        If x IsNot Nothing Then height = x
        x = xr.GetAttribute("top")
        If x IsNot Nothing Then top = x
        x = xr.GetAttribute("left")
        If x IsNot Nothing Then left = x
        x = xr.GetAttribute("value")
        If x IsNot Nothing Then r = x
        x = xr.GetAttribute("src")
        If x IsNot Nothing Then bts = Convert.FromBase64String(x)

        ' Create real object from type and persistence value
        Select Case t
          Case "Pen" : v = New Pen(color) With {.Width = width}
          Case "Double" : v = Val(r)
          Case "Single" : v = Convert.ToSingle(Val(r))
          Case "Int32", "Integer" : v = Convert.ToInt32(Val(r))
          Case "Int64", "Long" : v = Convert.ToInt64(Val(r))
          Case "Bitmap" : v = New Bitmap(New IO.MemoryStream(bts))
          ' Collections read their children through m_ReadItems, which consumes up to the closing
          ' </array>, so a caller's loop never sees the nested items.
          Case "ArrayList"
            Dim al As New ArrayList
            Dim count As Integer = Integer.Parse(xr.GetAttribute("count"))
            al.AddRange(m_ReadItems("array", xr, count))
            v = al
          Case "Object[]"
            Dim count As Integer = Integer.Parse(xr.GetAttribute("count"))
            Dim o As [Object]() = m_ReadItems("array", xr, count).ToArray()
            v = o
          Case "SolidBrush" : v = New SolidBrush(color)
          Case "Color" : v = color
          Case "Boolean" : v = (r = "-1")
          ' Fields are taken by fixed offsets from the yyMMddHHmmss text, so the value must be
          ' exactly twelve digits.
          Case "DateTime" : Dim s As String = r.ToString() : v = New Date(Globalization.CultureInfo.InvariantCulture.Calendar.ToFourDigitYear(Convert.ToInt32(s.Substring(0, 2))), Convert.ToInt32(s.Substring(2, 2)), Convert.ToInt32(s.Substring(4, 2)), Convert.ToInt32(s.Substring(6, 2)), Convert.ToInt32(s.Substring(8, 2)), Convert.ToInt32(s.Substring(10, 2)))
          Case "Rectangle" : v = New Rectangle(left, top, width, height)
          Case "Font" : v = New Font(ff, fs)
          ' Strings and any unlisted type come back as the raw value text; a "Nothing" item has no
          ' value attribute, so it yields Nothing.
          Case Else : v = r
        End Select
      Else
        v = Nothing
      End If

      Return v
    End Function

    ''' <summary>
    ''' Fills a preallocated array from the following elements until propName's end tag; elements
    ''' past the array's length are read but dropped.
    ''' </summary>
    Private Sub m_ReadArray(ByVal propName As String, ByVal xr As Xml.XmlTextReader, ByRef array As Object)
      Dim j As Integer = 0
      While xr.Read()
        If xr.NodeType = Xml.XmlNodeType.EndElement And xr.Name = propName Then
          Exit While
        End If
        If xr.NodeType = Xml.XmlNodeType.Element AndAlso j < array.Length Then
          array(j) = m_ReadObject(xr)
          j = j + 1
        End If
      End While
    End Sub

    ' Read at most maxCount elements until the closing tag of propName
    Private Function m_ReadItems(ByVal propName As String, ByVal xr As Xml.XmlTextReader, ByVal maxCount As Integer) As List(Of Object)
      Dim items As New List(Of Object)
      ' Reading continues past maxCount so the reader always stops on the end tag; self-closing
      ' items produce no end node, and nested arrays are consumed inside m_ReadObject, so only
      ' direct children are counted.
      While xr.Read()
        If xr.NodeType = Xml.XmlNodeType.EndElement And xr.Name = propName Then
          Exit While
        End If
        If xr.NodeType = Xml.XmlNodeType.Element AndAlso items.Count < maxCount Then
          items.Add(m_ReadObject(xr))
        End If
      End While
      Return items
    End Function

    ''' <summary>
    ''' Copies via late binding into any typed array, which must have at least items.Count slots.
    ''' </summary>
    Private Sub m_FillArray(ByVal items As List(Of Object), ByVal array As Object)
      For j As Integer = 0 To items.Count - 1
        array(j) = items(j)
      Next
    End Sub

    ''' <summary>
    ''' Gzips the bytes in memory; leaveOpen is True so the stream survives gz.Dispose, which must
    ''' run first to flush the compressed data and footer before the stream is read.
    ''' </summary>
    Private Function CompressByte(ByVal byteSource As Byte()) As Byte()
      Dim ms As New System.IO.MemoryStream
      Dim gz As New System.IO.Compression.GZipStream(ms, _
           System.IO.Compression.CompressionMode.Compress, True)
      gz.Write(byteSource, 0, byteSource.Length)
      gz.Dispose()
      ms.Position = 0
      Dim Results(CInt(ms.Length)) As Byte
      ms.Read(Results, 0, Results.Length)
      ms.Dispose()
      Return Results
    End Function

    ''' <summary>
    ''' Reverses CompressByte and returns Nothing for input that is not valid gzip data.
    ''' </summary>
    Private Function DecompressByte(ByVal byteCompressed As Byte()) As Byte()
      Try
        Dim ms As New System.IO.MemoryStream(byteCompressed)
        Dim gz As New System.IO.Compression.GZipStream(ms, _
                                 System.IO.Compression.CompressionMode.Decompress)

        Dim output As New System.IO.MemoryStream
        gz.CopyTo(output)
        gz.Dispose()
        ms.Dispose()
        Dim result As Byte() = output.ToArray()
        output.Dispose()
        Return result
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    ' -----------------------------------------------------------------------------------
    '                    INTERFACE FUNCTIONALITY

    ' Apply the settings previously saved to the embeded CrossingCharts
    Public Sub Apply(ByVal settings As String, Optional ByVal discardData As Boolean = True)
      ' Reverses GetSettings: Base64 decode, gunzip, then UTF-8 decode back to the settings XML.
      Dim b As Byte() = Convert.FromBase64String(settings), asc As New Text.UTF8Encoding()
      ' Resetting comes first because properties left at their defaults were never saved, so only
      ' a reset restores them.
      _chart.Reset(discardData)
      m_Apply(asc.GetString(DecompressByte(b)), discardData)
    End Sub

    Private Sub m_Apply(ByVal s As String, ByVal discardData As Boolean)
      ' Refresh is suspended while many properties are set and restored afterwards; if it was off,
      ' one explicit RefreshChart runs at the end.
      Dim autoR = _chart.AutoRefresh
      _chart.AutoRefresh = False
      Dim y As New IO.StringReader(s)
      Dim xr = New Xml.XmlTextReader(y)
      ' The settings text arrives as external input, so DTD processing is refused.
      xr.DtdProcessing = Xml.DtdProcessing.Prohibit
      While xr.Read()
        ' Only top-level property elements reach this loop; their nested items are consumed by
        ' m_ReadItems or m_ReadObject.
        If xr.NodeType = Xml.XmlNodeType.Element Then

          Dim t As String = xr.GetAttribute("type")
          If t IsNot Nothing Then

            Dim propName = xr.Name
            ' Series is applied only when data is not discarded, matching what GetSettings wrote.
            If propName <> "Series" Or (propName = "Series" And Not discardData) Then

              ' Create object from xml data
              Dim v As Object = Nothing
              If (t.EndsWith("[]")) Then

                ' The count attribute becomes an upper bound; count="3" gives bound 2, and if only
                ' two items are read it is cut to 1, so the array length always equals the number
                ' of items read.
                Dim count As Integer = CDbl(xr.GetAttribute("count")) - 1
                Dim name As String = t.Substring(0, t.Length - 2)
                Dim items As List(Of Object) = m_ReadItems(propName, xr, count + 1)
                count = items.Count - 1
                ' Element types not listed here leave v as Nothing, and that Nothing is still
                ' assigned below.
                Select Case name
                  Case "Pen"
                    Dim array(count) As Pen
                    m_FillArray(items, array)
                    v = array
                  Case "Single"
                    Dim array(count) As Single
                    m_FillArray(items, array)
                    v = array
                  Case "Image"
                    Dim array(count) As Bitmap
                    m_FillArray(items, array)
                    v = array
                  Case "String"
                    Dim array(count) As String
                    m_FillArray(items, array)
                    v = array
                  Case "ArrayList"
                    Dim array(count) As ArrayList
                    m_FillArray(items, array)
                    v = array
                  Case "Brush"
                    Dim array(count) As Brush
                    m_FillArray(items, array)
                    v = array
                  Case "SolidBrush"
                    Dim array(count) As SolidBrush
                    m_FillArray(items, array)
                    v = array
                  Case "Color"
                    Dim array(count) As Color
                    m_FillArray(items, array)
                    v = array
                End Select
              Else
                v = m_ReadObject(xr)
              End If

              ' Set value for current object's property
              Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(_chart)
              ' Properties are matched by element name; a name with no matching property is
              ' ignored.
              For Each pd As PropertyDescriptor In pdc
                If pd.Name = propName Then
                  pd.SetValue(_chart, v)
                  Exit For
                End If
              Next

            End If
          End If
        End If
      End While

      xr.Close()
      y.Close()

      _chart.AutoRefresh = autoR
      If Not autoR Then _chart.RefreshChart()
    End Sub


    ' Get the current CrossingCharts settings encoded in Base64
    Public Function GetSettings(Optional ByVal discardData As Boolean = True) As String

      ' Compact form: settings XML, UTF-8 bytes, gzip, then Base64, the exact reverse of Apply.
      m_Collect(discardData)

      Dim asc As New Text.UTF8Encoding()
      Dim bytes As Byte() = asc.GetBytes(s)
      Return Convert.ToBase64String(CompressByte(bytes))

    End Function


    ' Obtain the calling code to populate this embedded object
    Public Function GetCode(language As CODE_LANGUAGE) As String
      ' These must be set before m_Collect, since m_SaveSetting reads them for every literal,
      ' statement end and constructor keyword.
      lang = language
      If language = CODE_LANGUAGE.CSHARP Then
        term = ";"
        newKW = "new"
      Else
        term = ""
        newKW = "New"
      End If

      ' Series is always left out here because the data is emitted below as SeriesFactory calls.
      m_Collect(True)
      ' This local shadows the XML field s, which is not used after collecting.
      Dim s As String
      If language = CODE_LANGUAGE.VBNET Then
        s = "With CrossingCharts1   ' TODO: change ""CrossingCharts1"" name if neccesary" & vbCrLf
        s &= "  .AutoRefresh = False" & vbCrLf & code & vbCrLf & "  ' Chart data" & vbCrLf
        s &= "  Dim sf as New SeriesFactory" & vbCrLf
      Else
        s = "// TODO: change ""chart"" name if neccesary" & vbCrLf
        s &= "chart.AutoRefresh = false;" & vbCrLf & code & vbCrLf & "// Chart data" & vbCrLf
        s &= "SeriesFactory sf = new SeriesFactory();" & vbCrLf
      End If

      Dim sf As New SeriesFactory
      ' Series after the first start with NewSerie; in VB each line gets two spaces to sit inside
      ' the With block.
      For i As Integer = 1 To _chart.Series.Length
        If i > 1 Then
          If language = CODE_LANGUAGE.VBNET Then s &= "  "
          s &= "sf.NewSerie()" & term & vbCrLf
        End If
        For j As Integer = 1 To _chart.Series(i - 1).Count
          If language = CODE_LANGUAGE.VBNET Then s &= "  "
          ' The chart style decides each point's shape: bubble and high-low-close take three
          ' values, candlestick four, Gantt two dates and a number, high-low and XY two, and the
          ' spline deviation style three.
          Select Case _chart.Style
            Case STYLE2D3D.STYLE2D_BUBBLE
              s &= "sf.AddBubble(" & m_WriteNumber(_chart.Series(i - 1)(j - 1)(0)) & ", " _
                & m_WriteNumber(_chart.Series(i - 1)(j - 1)(1)) & ", " _
                & m_WriteNumber(_chart.Series(i - 1)(j - 1)(2)) & ")"
            Case STYLE2D3D.STYLE2D_CANDLESTICK
              s &= "sf.AddHighLowOpenClose(" & m_WriteNumber(_chart.Series(i - 1)(j - 1)(0)) & ", " _
                & m_WriteNumber(_chart.Series(i - 1)(j - 1)(1)) & ", " _
                & m_WriteNumber(_chart.Series(i - 1)(j - 1)(2)) & ", " _
                & m_WriteNumber(_chart.Series(i - 1)(j - 1)(3)) & ")"
            Case STYLE2D3D.STYLE2D_GANTT
              s &= "sf.AddTask(" & m_WriteDateTime(_chart.Series(i - 1)(j - 1)(0)) & ", " _
                & m_WriteDateTime(_chart.Series(i - 1)(j - 1)(1)) & ", " _
                & m_WriteNumber(_chart.Series(i - 1)(j - 1)(2)) & ")"
            Case STYLE2D3D.STYLE2D_HIGHLOWCLOSE
              s &= "sf.AddHighLowClose(" & m_WriteNumber(_chart.Series(i - 1)(j - 1)(0)) & ", " _
                & m_WriteNumber(_chart.Series(i - 1)(j - 1)(1)) & ", " _
                & m_WriteNumber(_chart.Series(i - 1)(j - 1)(2)) & ")"
            Case STYLE2D3D.STYLE2D_HIGHLOW
              s &= "sf.AddHighLow(" & m_WriteNumber(_chart.Series(i - 1)(j - 1)(0)) & ", " _
                & m_WriteNumber(_chart.Series(i - 1)(j - 1)(1)) & ")"
            Case STYLE2D3D.STYLE2D_XY_DATETIME, STYLE2D3D.STYLE2D_XY_LINE_DATETIME
              s &= "sf.AddDateTimeValue(" & m_WriteDateTime(_chart.Series(i - 1)(j - 1)(0)) & ", " _
                & m_WriteNumber(_chart.Series(i - 1)(j - 1)(1)) & ")"
            Case STYLE2D3D.STYLE2D_XY, STYLE2D3D.STYLE2D_XY_SPLINE
              s &= "sf.AddPoint(" & m_WriteNumber(_chart.Series(i - 1)(j - 1)(0)) & ", " _
                & m_WriteNumber(_chart.Series(i - 1)(j - 1)(1)) & ")"
            Case STYLE2D3D.STYLE2D_XY_SPLINE_DEV
              s &= "sf.AddPoint(" & m_WriteNumber(_chart.Series(i - 1)(j - 1)(0)) & ", " _
                & m_WriteNumber(_chart.Series(i - 1)(j - 1)(1)) & ", " _
                & m_WriteNumber(_chart.Series(i - 1)(j - 1)(2)) & ")"
            Case Else
              ' Any other style treats each point as a single value.
              s &= "sf.AddValue(" & m_WriteNumber(_chart.Series(i - 1)(j - 1)) & ")"
          End Select
          s &= term & vbCrLf
        Next
      Next
      ' The generated code ends by handing the collected series to the chart through ApplyTo.
      If language = CODE_LANGUAGE.VBNET Then
        s &= "  sf.ApplyTo(CrossingCharts1)" & vbCrLf & "End With" & vbCrLf
      Else
        s &= "sf.ApplyTo(chart);" & vbCrLf
      End If

      Return s

    End Function
  End Class
End Namespace
