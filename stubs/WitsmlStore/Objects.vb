' Stand-in for the WITSML 1.3.1.1 store's data: the objects it is given, one file each, in
'   <dataFolder>/well/<uid>.xml
'   <dataFolder>/wellbore/<uidWell>/<uid>.xml
'   <dataFolder>/<type>/<uidWell>/<uidWellbore>/<uid>.xml     (trajectory, log, target, message, ...)
' (each uid escaped as in a URL). A file holds the singular object element, namespace
' http://www.witsml.org/schemas/131. A query selects the objects whose uids and set (non-empty)
' elements match it and answers the elements it names, or those that OptionsIn returnElements
' asks for (all, header-only, id-only); a log's rows are those within the query's startIndex /
' endIndex or startDateTimeIndex / endDateTimeIndex, at most dataRowCount of them, and its header
' gives the index range and count of the rows it holds.
Imports System.Globalization
Imports System.IO

Friend Class Objects

    Private ReadOnly Folder As String
    Private Shared ReadOnly Ranges As String() = {"startIndex", "endIndex", "startDateTimeIndex", "endDateTimeIndex", "dataRowCount"}
    Private Shared ReadOnly Names As String() = {"nameWell", "nameWellbore", "name"}

    Public Sub New(dataFolder As String)
        Folder = dataFolder
    End Sub

    Public Function Capabilities() As String
        Dim ns As XNamespace = "http://www.witsml.org/api/131"
        Return New XElement(ns + "capServers", New XAttribute("version", "1.3.1"),
            New XElement(ns + "capServer", New XAttribute("apiVers", "1.3.1"), New XElement(ns + "name", "WITSML store stand-in"), New XElement(ns + "schemaVersion", "1.3.1.1"),
                From f In {"GetFromStore", "AddToStore", "UpdateInStore", "DeleteFromStore"} Select New XElement(ns + "function", New XAttribute("name", "WMLS_" & f)))).ToString()
    End Function

    ''' <summary>The objects of the store that match each object of QueryIn, as returnElements asks.</summary>
    Public Function GetFromStore(typeIn As String, queryIn As String, optionsIn As String, ByRef xmlOut As String, ByRef suppMsg As String) As Short
        Dim query As XElement = Nothing
        Dim code = Parse(typeIn, queryIn, query, suppMsg)
        If code <> 1 Then Return code
        Dim returnElements = "requested"
        For Each o In If(optionsIn, "").Split(";"c).Where(Function(s) s.StartsWith("returnElements="))
            returnElements = o.Substring(15)
        Next
        Dim answer As New XElement(query.Name, New XAttribute("version", "1.3.1.1"))
        For Each q In query.Elements()
            Dim typeDir = Path.Combine(Folder, q.Name.LocalName)
            If Not Directory.Exists(typeDir) Then Continue For
            For Each file In Directory.GetFiles(typeDir, "*.xml", SearchOption.AllDirectories).OrderBy(Function(f) f, StringComparer.Ordinal)
                Dim o = XElement.Load(file)
                If Not Matches(o, q) Then Continue For
                ' A log's header answers the range of the rows it holds, also where its file was written by hand.
                If o.Name.LocalName = "log" Then SetRange(o)
                Dim found As XElement
                Select Case returnElements
                    Case "all" : found = New XElement(o)
                    Case "header-only" : found = New XElement(o) : found.Elements(o.Name.Namespace + "logData").Remove()
                    Case "id-only" : found = New XElement(o.Name, o.Attributes(), o.Elements().Where(Function(e) Names.Contains(e.Name.LocalName)))
                    Case "requested" : found = Project(o, q)
                    Case Else
                        suppMsg = "returnElements=" & returnElements & " is not supported"
                        Return -441
                End Select
                If found.Element(o.Name.Namespace + "logData") IsNot Nothing Then SelectRows(found, q)
                answer.Add(found)
            Next
        Next
        xmlOut = answer.ToString(SaveOptions.DisableFormatting)
        Return 1
    End Function

    ''' <summary>
    ''' Adds, updates or deletes the objects of the XML: Add needs a new uid (one is made when it is
    ''' empty; SuppMsgOut returns it) and an existing parent, Update merges the given elements into
    ''' the stored object (log rows added or replaced by their index), Delete removes the objects by
    ''' their uids, a well or wellbore only when nothing is left under it.
    ''' </summary>
    Public Function Change(action As String, typeIn As String, xmlIn As String, ByRef suppMsg As String) As Short
        Dim root As XElement = Nothing
        Dim code = Parse(typeIn, xmlIn, root, suppMsg)
        If code <> 1 Then Return code
        Dim done As New List(Of Action)
        Dim uids As New List(Of String)
        For Each given In root.Elements()
            Dim type = given.Name.LocalName
            If action = "AddToStore" AndAlso CStr(given.@uid) = "" Then given.SetAttributeValue("uid", Guid.NewGuid().ToString())
            Dim keys As New List(Of String)
            For Each parent In If(type = "well", New String() {}, If(type = "wellbore", {"uidWell"}, {"uidWell", "uidWellbore"}))
                If CStr(given.Attribute(parent)) = "" Then suppMsg = type & " needs its " & parent : Return -406
                keys.Add(Uri.EscapeDataString(given.Attribute(parent).Value))
            Next
            If CStr(given.@uid) = "" Then suppMsg = type & " needs its uid" : Return -415
            Dim parentFile = If(keys.Count = 0, Nothing, Path.Combine(Folder, If(type = "wellbore", "well", "wellbore"), String.Join("/", keys)) & ".xml")
            keys.Add(Uri.EscapeDataString(given.@uid))
            Dim key = String.Join("/", keys)
            Dim file = Path.Combine(Folder, type, key) & ".xml"
            uids.Add(given.@uid)
            Select Case action
                Case "AddToStore"
                    If IO.File.Exists(file) Then suppMsg = type & " " & given.@uid & " already exists" : Return -405
                    If parentFile IsNot Nothing AndAlso Not IO.File.Exists(parentFile) Then suppMsg = "the parent of " & type & " " & given.@uid & " does not exist" : Return -481
                    If type = "log" Then SetRange(given)
                    done.Add(Sub() Save(given, file))
                Case "UpdateInStore"
                    If Not IO.File.Exists(file) Then suppMsg = type & " " & given.@uid & " does not exist" : Return -433
                    Dim stored = XElement.Load(file)
                    Merge(stored, given)
                    If type = "log" Then SetRange(stored)
                    done.Add(Sub() Save(stored, file))
                Case Else
                    If Not IO.File.Exists(file) Then suppMsg = type & " " & given.@uid & " does not exist" : Return -433
                    If Directory.GetDirectories(Folder).Any(Function(d) Directory.Exists(Path.Combine(d, key)) AndAlso Directory.GetFiles(Path.Combine(d, key), "*.xml", SearchOption.AllDirectories).Any()) Then
                        suppMsg = type & " " & given.@uid & " still holds objects: delete them first"
                        Return -432
                    End If
                    done.Add(Sub() IO.File.Delete(file))
            End Select
        Next
        done.ForEach(Sub(a) a())
        suppMsg = If(action = "AddToStore", String.Join(",", uids), "")
        Return 1
    End Function

    ''' <summary>Reads the plural root of QueryIn / XMLin, checking it against WMLtypeIn.</summary>
    Private Shared Function Parse(typeIn As String, xml As String, ByRef root As XElement, ByRef suppMsg As String) As Short
        If String.IsNullOrEmpty(typeIn) Then suppMsg = "WMLtypeIn is empty" : Return -407
        If String.IsNullOrEmpty(xml) Then suppMsg = "the input template is empty" : Return -408
        Try
            root = XElement.Parse(xml)
        Catch ex As Exception
            suppMsg = ex.Message
            Return -409
        End Try
        If root.Name.NamespaceName <> "http://www.witsml.org/schemas/131" Then suppMsg = "the template is not in the WITSML 1.3.1.1 namespace" : Return -403
        Dim plural = root.Name.LocalName
        If Not plural.Equals(typeIn & "s", StringComparison.OrdinalIgnoreCase) OrElse root.Elements().Any(Function(e) e.Name.LocalName & "s" <> plural) Then
            suppMsg = "the template's root must be the plural of " & typeIn & " and hold " & typeIn & " objects"
            Return -401
        End If
        Return 1
    End Function

    Private Shared Sub Save(o As XElement, file As String)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        o.Save(file)
    End Sub

    ''' <summary>Whether the stored element holds every set attribute and value of the query element (log ranges aside).</summary>
    Private Shared Function Matches(o As XElement, q As XElement) As Boolean
        If q.Attributes().Any(Function(a) Not a.IsNamespaceDeclaration AndAlso a.Value <> "" AndAlso Not String.Equals(CStr(o.Attribute(a.Name)), a.Value, StringComparison.OrdinalIgnoreCase)) Then Return False
        If Not q.HasElements Then Return q.Value = "" OrElse String.Equals(o.Value.Trim(), q.Value.Trim(), StringComparison.OrdinalIgnoreCase)
        Return q.Elements().All(Function(c) Ranges.Contains(c.Name.LocalName) OrElse Not IsSet(c) OrElse o.Elements(c.Name).Any(Function(s) Matches(s, c)))
    End Function

    Private Shared Function IsSet(q As XElement) As Boolean
        Return q.DescendantsAndSelf().Any(Function(e) (Not e.HasElements AndAlso e.Value <> "") OrElse e.Attributes().Any(Function(a) Not a.IsNamespaceDeclaration AndAlso a.Value <> ""))
    End Function

    ''' <summary>The stored element with its uids and the elements the query names.</summary>
    Private Shared Function Project(o As XElement, q As XElement) As XElement
        Dim result As New XElement(o.Name, o.Attributes().Where(Function(a) a.Name.LocalName.StartsWith("uid") OrElse q.Attribute(a.Name) IsNot Nothing))
        For Each name In q.Elements().Select(Function(e) e.Name).Distinct()
            Dim asked = q.Element(name)
            For Each s In o.Elements(name)
                If Not asked.HasElements Then
                    result.Add(New XElement(s))
                ElseIf Matches(s, asked) Then
                    result.Add(Project(s, asked))
                End If
            Next
        Next
        Return result
    End Function

    Private Shared Sub Merge(stored As XElement, given As XElement)
        For Each a In given.Attributes().Where(Function(x) Not x.IsNamespaceDeclaration AndAlso x.Name.Namespace = XNamespace.None)
            stored.SetAttributeValue(a.Name, a.Value)
        Next
        If Not given.HasElements Then
            If given.Value <> "" Then stored.Value = given.Value
            Return
        End If
        For Each g In given.Elements()
            Dim uid = CStr(g.@uid)
            Dim s = If(uid Is Nothing, stored.Element(g.Name), stored.Elements(g.Name).FirstOrDefault(Function(e) CStr(e.@uid) = uid))
            If g.Name.LocalName = "logData" AndAlso s IsNot Nothing Then
                Dim rows As New SortedDictionary(Of Double, XElement)
                For Each row In s.Elements().Concat(g.Elements())
                    rows(RowIndex(stored, row.Value)) = New XElement(row)
                Next
                s.ReplaceNodes(rows.Values)
            ElseIf s Is Nothing Then
                stored.Add(New XElement(g))
            Else
                Merge(s, g)
            End If
        Next
    End Sub

    ''' <summary>Whether the log is indexed by time (else by depth or another number), and its index column (0-based).</summary>
    Private Shared Function IndexOf(log As XElement, ByRef column As Integer) As Boolean
        Dim ns = log.Name.Namespace
        Dim curve = log.Element(ns + "indexCurve")
        column = 0
        If curve IsNot Nothing Then
            Dim info = log.Elements(ns + "logCurveInfo").FirstOrDefault(Function(c) CStr(c.Element(ns + "mnemonic")) = curve.Value)
            column = CInt(If(CStr(curve.@columnIndex), If(CStr(info?.Element(ns + "columnIndex")), "1"))) - 1
        End If
        Return CStr(log.Element(ns + "indexType")) = "date time"
    End Function

    ''' <summary>The index of a row, a time as its UTC ticks.</summary>
    Private Shared Function RowIndex(log As XElement, row As String) As Double
        Dim column As Integer
        Dim time = IndexOf(log, column)
        Return ToIndex(row.Split(","c)(column), time)
    End Function

    Private Shared Function ToIndex(value As String, time As Boolean) As Double
        If time Then Return DateTime.Parse(value.Trim(), CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal).Ticks
        Return Double.Parse(value.Trim(), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Keeps the log rows within the query's index range, at most dataRowCount of them, and sets the range of what is left.</summary>
    Private Shared Sub SelectRows(log As XElement, q As XElement)
        Dim ns = log.Name.Namespace
        Dim column As Integer
        Dim time = IndexOf(log, column)
        Dim bound = Function(name As String, none As Double) If(CStr(q.Element(ns + name)) = "", none, ToIndex(q.Element(ns + name).Value, time))
        Dim first = bound(If(time, "startDateTimeIndex", "startIndex"), Double.MinValue)
        Dim last = bound(If(time, "endDateTimeIndex", "endIndex"), Double.MaxValue)
        Dim count = CInt(Val(CStr(q.Element(ns + "dataRowCount"))))
        Dim rows = log.Element(ns + "logData").Elements().Where(Function(r) RowIndex(log, r.Value) >= first AndAlso RowIndex(log, r.Value) <= last).ToList()
        If count > 0 Then rows = rows.Take(count).ToList()
        log.Element(ns + "logData").ReplaceNodes(rows)
        SetRange(log)
    End Sub

    ''' <summary>Sets dataRowCount and the start and end index of the log from its rows.</summary>
    Private Shared Sub SetRange(log As XElement)
        Dim ns = log.Name.Namespace
        Dim rows = log.Element(ns + "logData")?.Elements().Select(Function(r) RowIndex(log, r.Value)).ToList()
        If rows Is Nothing Then Return
        Dim column As Integer
        Dim time = IndexOf(log, column)
        For Each name In Ranges
            log.Elements(ns + name).Remove()
        Next
        If rows.Count = 0 Then Return
        Dim anchor = log.Elements().FirstOrDefault(Function(e) {"indexCurve", "nullValue", "logParam", "logCurveInfo", "logData"}.Contains(e.Name.LocalName))
        Dim put = Sub(e As XElement)
                      If anchor Is Nothing Then log.Add(e) Else anchor.AddBeforeSelf(e)
                  End Sub
        put(New XElement(ns + "dataRowCount", rows.Count))
        If time Then
            put(New XElement(ns + "startDateTimeIndex", New DateTime(CLng(rows.Min()), DateTimeKind.Utc).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")))
            put(New XElement(ns + "endDateTimeIndex", New DateTime(CLng(rows.Max()), DateTimeKind.Utc).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")))
        Else
            Dim uom = CStr(log.Elements(ns + "logCurveInfo").ElementAtOrDefault(column)?.Element(ns + "unit"))
            put(New XElement(ns + "startIndex", New XAttribute("uom", If(uom, "")), rows.Min()))
            put(New XElement(ns + "endIndex", New XAttribute("uom", If(uom, "")), rows.Max()))
        End If
    End Sub

End Class
