' Converts a tree of Pure3D frontend chunks to and from XML: a project chunk maps to a project
' document, each screen chunk to a screen document and each page chunk to a page document. The
' Write methods walk a chunk's Children and emit elements through a caller-supplied XmlWriter,
' which should be built with CreateWriterSettings, since WriteStartDocument writes its own
' declaration. The Update methods and AddDrawingElementChunks go the other way: they read the same
' element and attribute names, clear the affected children and rebuild them. Loading a project
' file cascades from project to screens to pages, and each page goes on to its layers and drawing
' elements.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml
Imports Pure3D
Imports SlimDX

Namespace DalnoZo.Radical
Public Class FrontendUtil
    ''' <summary>
    ''' Starts the document and writes the declaration by hand, with single quotes and a CRLF.
    ''' CreateWriterSettings sets OmitXmlDeclaration, so this raw text is the only declaration in
    ''' the output.
    ''' </summary>
    Public Shared Sub WriteStartDocument(ByVal Writer As XmlWriter)
        Writer.WriteStartDocument()
        Writer.WriteRaw("<?xml version='1.0'?>" & vbCrLf)
    End Sub
    ''' <summary>
    ''' Puts a CRLF after the root end tag so the file ends with a line break, then closes the
    ''' document.
    ''' </summary>
    Public Shared Sub WriteEndDocument(ByVal Writer As XmlWriter)
        Writer.WriteRaw(vbCrLf)
        Writer.WriteEndDocument()
    End Sub
    ''' <summary>
    ''' Writes a scalar as an element holding one "value" attribute, for example &lt;Version
    ''' value="0"&gt;&lt;/Version&gt;. The reading side gets it back with
    ''' SelectSingleNode(Name).Attributes("value").
    ''' </summary>
    Public Shared Sub WriteValue(ByVal Writer As XmlWriter, ByVal Name As String, ByVal Value As String)
        Writer.WriteStartElement(Name)
        Writer.WriteStartAttribute("value")
        Writer.WriteValue(Value)
        Writer.WriteEndAttribute()
        Writer.WriteFullEndElement()
    End Sub
    ''' <summary>
    ''' Settings every writer for these documents should use: four-space indentation and UTF-8 with
    ''' no byte order mark (the False argument). The writer's own declaration is turned off because
    ''' WriteStartDocument writes one.
    ''' </summary>
    Public Shared Function CreateWriterSettings() As XmlWriterSettings
        Dim Settings As New XmlWriterSettings
        Settings.Indent = True
        Settings.IndentChars = New String(" "c, 4)
        Settings.OmitXmlDeclaration = True
        Settings.Encoding = New UTF8Encoding(False)

        Return Settings
    End Function
    ''' <summary>
    ''' Always writes a full end tag, so empty elements come out as &lt;X&gt;&lt;/X&gt; rather than
    ''' &lt;X /&gt;.
    ''' </summary>
    Public Shared Sub WriteEndElement(ByVal Writer As XmlWriter)
        Writer.WriteFullEndElement()
    End Sub
    ''' <summary>
    ''' Writes lowercase "true" or "false", the only two spellings ToBoolean accepts when the file
    ''' is read back.
    ''' </summary>
    Public Shared Sub WriteAttributeBoolean(ByVal Writer As XmlWriter, ByVal Name As String, ByVal Value As Boolean)
        Writer.WriteAttributeString(Name, If(Value, "true", "false"))
    End Sub
    ''' <summary>
    ''' Writes the elements shared by every bounded drawable: position, size, justification, colour,
    ''' translucency and rotation. UpdateBoundedDrawable reads the same names back. The reader looks
    ''' each element up by name, so their order here is only a matter of layout.
    ''' </summary>
    Public Shared Sub WriteBoundedDrawableElements(ByVal Writer As XmlWriter, ByVal FrontendBoundedDrawableChunk As FrontendBoundedDrawableChunk)
        Writer.WriteStartElement("Position")
        Writer.WriteAttributeString("x", FrontendBoundedDrawableChunk.PositionX.ToString(CultureInfo.InvariantCulture))
        Writer.WriteAttributeString("y", FrontendBoundedDrawableChunk.PositionY.ToString(CultureInfo.InvariantCulture))
        WriteEndElement(Writer)

        Writer.WriteStartElement("Dimension")
        Writer.WriteAttributeString("width", FrontendBoundedDrawableChunk.DimensionX.ToString(CultureInfo.InvariantCulture))
        Writer.WriteAttributeString("height", FrontendBoundedDrawableChunk.DimensionY.ToString(CultureInfo.InvariantCulture))
        WriteEndElement(Writer)

        ' The vertical and horizontal values each accept three members and map them to fixed
        ' lowercase words. Any other value throws before the Justification element is closed,
        ' which leaves the writer's output incomplete.
        Writer.WriteStartElement("Justification")
        If FrontendBoundedDrawableChunk.JustificationY = FrontendBoundedDrawableChunk.Justifications.Top Then
            Writer.WriteAttributeString("vertical", "top")
        ElseIf FrontendBoundedDrawableChunk.JustificationY = FrontendBoundedDrawableChunk.Justifications.Bottom Then
            Writer.WriteAttributeString("vertical", "bottom")
        ElseIf FrontendBoundedDrawableChunk.JustificationY = FrontendBoundedDrawableChunk.Justifications.Centre Then
            Writer.WriteAttributeString("vertical", "centre")
        Else
            Throw New Exception("Unrecognised vertical justification.")
        End If
        If FrontendBoundedDrawableChunk.JustificationX = FrontendBoundedDrawableChunk.Justifications.Left Then
            Writer.WriteAttributeString("horizontal", "left")
        ElseIf FrontendBoundedDrawableChunk.JustificationX = FrontendBoundedDrawableChunk.Justifications.Right Then
            Writer.WriteAttributeString("horizontal", "right")
        ElseIf FrontendBoundedDrawableChunk.JustificationX = FrontendBoundedDrawableChunk.Justifications.Centre Then
            Writer.WriteAttributeString("horizontal", "centre")
        Else
            Throw New Exception("Unrecognised horizontal justification.")
        End If
        WriteEndElement(Writer)

        ' The channels are written R, G, B, A. The reader passes them to Color.FromArgb in A, R,
        ' G, B order, which is the order that method expects.
        Writer.WriteStartElement("Colour")
        Writer.WriteAttributeString("red", FrontendBoundedDrawableChunk.Colour.R.ToString(CultureInfo.InvariantCulture))
        Writer.WriteAttributeString("green", FrontendBoundedDrawableChunk.Colour.G.ToString(CultureInfo.InvariantCulture))
        Writer.WriteAttributeString("blue", FrontendBoundedDrawableChunk.Colour.B.ToString(CultureInfo.InvariantCulture))
        Writer.WriteAttributeString("alpha", FrontendBoundedDrawableChunk.Colour.A.ToString(CultureInfo.InvariantCulture))
        WriteEndElement(Writer)

        ' Only translucency 0 has a textual form ("normal"). Any other value stops the export with
        ' an exception, and UpdateBoundedDrawable only maps "normal" back to 0.
        If FrontendBoundedDrawableChunk.Translucency = 0 Then
            WriteValue(Writer, "Translucency", "normal")
        Else
            Throw New Exception("Unrecognised translucency.")
        End If

        ' Rotation is fixed to six decimals in the invariant culture, so 1.5 becomes "1.500000"
        ' and 0.1234567 becomes "0.123457". Precision beyond the sixth decimal is lost when the
        ' file is read back.
        WriteValue(Writer, "Rotation", FrontendBoundedDrawableChunk.RotationValue.ToString("0.000000", CultureInfo.InvariantCulture))
    End Sub
    ''' <summary>
    ''' Writes a DrawingElements element for the children of a layer or group. Children are handled
    ''' in their stored order, and AddDrawingElementChunks appends them back in that same order. A
    ''' child of any type not tested here is skipped without output.
    ''' </summary>
    Public Shared Sub WriteDrawingElementsElement(ByVal Writer As XmlWriter, ByVal Chunk As Pure3D.Chunk)
        Writer.WriteStartElement("DrawingElements")

        For Each Child As Pure3D.Chunk In Chunk.Children
            ' A group writes its own DrawingElements block by recursion, so nesting in the chunk
            ' tree becomes nesting in the XML at any depth.
            If Child.IsType(Pure3D.Chunk.Types.FrontendGroup, GetType(FrontendGroupChunk)) Then
                Dim FrontendGroupChunk As FrontendGroupChunk = Child
                Writer.WriteStartElement("Group")
                Writer.WriteAttributeString("Name", FrontendGroupChunk.Name)
                Writer.WriteAttributeString("Alpha", FrontendGroupChunk.Alpha.ToString(CultureInfo.InvariantCulture))

                WriteDrawingElementsElement(Writer, FrontendGroupChunk)

                WriteEndElement(Writer)
            ElseIf Child.IsType(Pure3D.Chunk.Types.FrontendMultiSprite, GetType(FrontendMultiSpriteChunk)) Then
                Dim FrontendMultiSpriteChunk As FrontendMultiSpriteChunk = Child
                Writer.WriteStartElement("MultiSprite")
                Writer.WriteAttributeString("Name", FrontendMultiSpriteChunk.Name)
                WriteBoundedDrawableElements(Writer, FrontendMultiSpriteChunk)

                ' The multi-sprite index is always written as "0", whatever state the chunk holds.
                WriteValue(Writer, "CurrentIndex", "0")

                Writer.WriteStartElement("Images")
                For Each ImageName As String In FrontendMultiSpriteChunk.ImageNames
                    Writer.WriteStartElement("Image")
                    Writer.WriteAttributeString("name", ImageName)
                    WriteEndElement(Writer)
                Next
                WriteEndElement(Writer)

                WriteEndElement(Writer)
            ElseIf Child.IsType(Pure3D.Chunk.Types.FrontendMultiText, GetType(FrontendMultiTextChunk)) Then
                Dim FrontendMultiTextChunk As FrontendMultiTextChunk = Child
                Writer.WriteStartElement("MultiText")
                Writer.WriteAttributeString("Name", FrontendMultiTextChunk.Name)
                WriteBoundedDrawableElements(Writer, FrontendMultiTextChunk)

                Writer.WriteStartElement("TextStyle")
                Writer.WriteAttributeString("name", FrontendMultiTextChunk.TextStyleName)
                WriteEndElement(Writer)

                Writer.WriteStartElement("Shadow")
                ' ShadowEnabled is a number: any non-zero value exports as "true". On reading,
                ' "true" becomes 1 and "false" becomes 0.
                WriteAttributeBoolean(Writer, "enabled", Not FrontendMultiTextChunk.ShadowEnabled = 0)
                Writer.WriteAttributeString("red", FrontendMultiTextChunk.ShadowColour.R.ToString(CultureInfo.InvariantCulture))
                Writer.WriteAttributeString("green", FrontendMultiTextChunk.ShadowColour.G.ToString(CultureInfo.InvariantCulture))
                Writer.WriteAttributeString("blue", FrontendMultiTextChunk.ShadowColour.B.ToString(CultureInfo.InvariantCulture))
                Writer.WriteAttributeString("alpha", FrontendMultiTextChunk.ShadowColour.A.ToString(CultureInfo.InvariantCulture))
                Writer.WriteAttributeString("x", FrontendMultiTextChunk.ShadowOffsetX.ToString(CultureInfo.InvariantCulture))
                Writer.WriteAttributeString("y", FrontendMultiTextChunk.ShadowOffsetY.ToString(CultureInfo.InvariantCulture))
                WriteEndElement(Writer)

                WriteValue(Writer, "CurrentIndex", FrontendMultiTextChunk.CurrentText.ToString(CultureInfo.InvariantCulture))

                Writer.WriteStartElement("Strings")
                ' Only the string-type children become String elements, in child order. This order
                ' is the list that CurrentIndex above points into. A text-bible string carries
                ' textBible and stringId, while a hard-coded one carries only hardCodedString. The
                ' reader tells the two apart by whether textBible is present.
                For Each StringChild As Pure3D.Chunk In FrontendMultiTextChunk.Children
                    If StringChild.IsType(Pure3D.Chunk.Types.FrontendStringTextBible, GetType(FrontendStringTextBibleChunk)) Then
                        Dim FrontendStringTextBibleChunk As FrontendStringTextBibleChunk = StringChild
                        Writer.WriteStartElement("String")
                        Writer.WriteAttributeString("textBible", FrontendStringTextBibleChunk.BibleName)
                        Writer.WriteAttributeString("stringId", FrontendStringTextBibleChunk.StringId)
                        WriteEndElement(Writer)
                    ElseIf StringChild.IsType(Pure3D.Chunk.Types.FrontendStringHardCoded, GetType(FrontendStringHardCodedChunk)) Then
                        Dim FrontendStringHardCodedChunk As FrontendStringHardCodedChunk = StringChild
                        Writer.WriteStartElement("String")
                        Writer.WriteAttributeString("hardCodedString", FrontendStringHardCodedChunk.String)
                        WriteEndElement(Writer)
                    End If
                Next
                WriteEndElement(Writer)

                WriteEndElement(Writer)
            ElseIf Child.IsType(Pure3D.Chunk.Types.FrontendPolygon, GetType(FrontendPolygonChunk)) Then
                Dim FrontendPolygonChunk As FrontendPolygonChunk = Child
                Writer.WriteStartElement("Polygon")
                Writer.WriteAttributeString("Name", FrontendPolygonChunk.Name)

                If FrontendPolygonChunk.Translucency = 0 Then
                    WriteValue(Writer, "Translucency", "normal")
                Else
                    Throw New Exception("Unrecognised translucency.")
                End If

                Writer.WriteStartElement("Vertexes")
                ' NumPoints controls the loop, and the same index is used in Points and Colours,
                ' so both lists need at least NumPoints entries. When NumPoints is 0 the range is
                ' 0 To -1 and an empty Vertexes element is written. Only X and Y are written, and
                ' the reader sets Z to 0.
                For Index As Integer = 0 To FrontendPolygonChunk.NumPoints - 1
                    Writer.WriteStartElement("Vertex")

                    Writer.WriteStartElement("Position")
                    Writer.WriteAttributeString("x", FrontendPolygonChunk.Points(Index).X.ToString(CultureInfo.InvariantCulture))
                    Writer.WriteAttributeString("y", FrontendPolygonChunk.Points(Index).Y.ToString(CultureInfo.InvariantCulture))
                    WriteEndElement(Writer)

                    Writer.WriteStartElement("Colour")
                    Writer.WriteAttributeString("red", FrontendPolygonChunk.Colours(Index).R.ToString(CultureInfo.InvariantCulture))
                    Writer.WriteAttributeString("green", FrontendPolygonChunk.Colours(Index).G.ToString(CultureInfo.InvariantCulture))
                    Writer.WriteAttributeString("blue", FrontendPolygonChunk.Colours(Index).B.ToString(CultureInfo.InvariantCulture))
                    Writer.WriteAttributeString("alpha", FrontendPolygonChunk.Colours(Index).A.ToString(CultureInfo.InvariantCulture))
                    WriteEndElement(Writer)

                    WriteEndElement(Writer)
                Next
                WriteEndElement(Writer)

                WriteEndElement(Writer)
            ElseIf Child.IsType(Pure3D.Chunk.Types.FrontendPure3DObject, GetType(FrontendPure3DObjectChunk)) Then
                Dim FrontendPure3DObjectChunk As FrontendPure3DObjectChunk = Child
                ' The Pure3dFile child stores the object's InventoryName under "name".
                ' AddDrawingElementChunks puts that attribute back into InventoryName.
                Writer.WriteStartElement("Pure3dObject")
                Writer.WriteAttributeString("Name", FrontendPure3DObjectChunk.Name)

                WriteBoundedDrawableElements(Writer, FrontendPure3DObjectChunk)

                Writer.WriteStartElement("Pure3dFile")
                Writer.WriteAttributeString("name", FrontendPure3DObjectChunk.InventoryName)
                WriteEndElement(Writer)

                WriteEndElement(Writer)
            End If
        Next

        WriteEndElement(Writer)
    End Sub
    ''' <summary>
    ''' Writes a complete page document. Each resource group scans all of the page's children and
    ''' keeps only its own type, so resources come out grouped by kind, whatever order they are
    ''' interleaved in among the children. Layers follow, each with its drawing elements.
    ''' </summary>
    Public Shared Sub WritePageDocument(ByVal Writer As XmlWriter, ByVal FrontendPageChunk As FrontendPageChunk)
        WriteStartDocument(Writer)

        Writer.WriteStartElement("Page")
        ' Each document type here writes a constant version of "0".
        WriteValue(Writer, "Version", "0")

        Writer.WriteStartElement("Resolution")
        Writer.WriteAttributeString("width", FrontendPageChunk.ResolutionX.ToString(CultureInfo.InvariantCulture))
        Writer.WriteAttributeString("height", FrontendPageChunk.ResolutionY.ToString(CultureInfo.InvariantCulture))
        WriteEndElement(Writer)

        Writer.WriteStartElement("Resources")

        Writer.WriteStartElement("Images")
        For Each Child As Pure3D.Chunk In FrontendPageChunk.Children
            If Child.IsType(Pure3D.Chunk.Types.FrontendImageResource, GetType(FrontendImageResourceChunk)) Then
                Dim FrontendImageResourceChunk As FrontendImageResourceChunk = Child
                Writer.WriteStartElement("Image")
                Writer.WriteAttributeString("name", FrontendImageResourceChunk.Name)
                Writer.WriteAttributeString("data", FrontendImageResourceChunk.Filename)
                WriteEndElement(Writer)
            End If
        Next
        WriteEndElement(Writer)

        ' The MovieClips group is always written empty.
        Writer.WriteStartElement("MovieClips")
        WriteEndElement(Writer)

        Writer.WriteStartElement("Pure3dFiles")
        For Each Child As Pure3D.Chunk In FrontendPageChunk.Children
            If Child.IsType(Pure3D.Chunk.Types.FrontendPure3DResource, GetType(FrontendPure3DResourceChunk)) Then
                Dim FrontendPure3DResourceChunk As FrontendPure3DResourceChunk = Child
                Writer.WriteStartElement("Pure3dFile")
                Writer.WriteAttributeString("name", FrontendPure3DResourceChunk.Name)
                Writer.WriteAttributeString("data", FrontendPure3DResourceChunk.Filename)
                ' The three Pure3d... attribute names are mixed-case, unlike the lowercase names
                ' on the other resources. UpdateFrontendPageChunk reads them with exactly this
                ' casing.
                Writer.WriteAttributeString("Pure3dInventoryName", FrontendPure3DResourceChunk.InventoryName)
                Writer.WriteAttributeString("Pure3dCameraName", FrontendPure3DResourceChunk.CameraName)
                Writer.WriteAttributeString("Pure3dAnimationName", FrontendPure3DResourceChunk.AnimationName)
                WriteEndElement(Writer)
            End If
        Next
        WriteEndElement(Writer)

        Writer.WriteStartElement("TextBibles")
        For Each Child As Pure3D.Chunk In FrontendPageChunk.Children
            If Child.IsType(Pure3D.Chunk.Types.FrontendTextBibleResource, GetType(FrontendTextBibleResourceChunk)) Then
                Dim FrontendTextBibleResourceChunk As FrontendTextBibleResourceChunk = Child
                Writer.WriteStartElement("TextBible")
                Writer.WriteAttributeString("name", FrontendTextBibleResourceChunk.Name)
                Writer.WriteAttributeString("data", FrontendTextBibleResourceChunk.Filename)
                Writer.WriteAttributeString("inventoryName", FrontendTextBibleResourceChunk.InventoryName)
                WriteEndElement(Writer)
            End If
        Next
        WriteEndElement(Writer)

        Writer.WriteStartElement("TextStyles")
        For Each Child As Pure3D.Chunk In FrontendPageChunk.Children
            If Child.IsType(Pure3D.Chunk.Types.FrontendTextStyleResource, GetType(FrontendTextStyleResourceChunk)) Then
                Dim FrontendTextStyleResourceChunk As FrontendTextStyleResourceChunk = Child
                Writer.WriteStartElement("TextStyle")
                Writer.WriteAttributeString("name", FrontendTextStyleResourceChunk.Name)
                Writer.WriteAttributeString("data", FrontendTextStyleResourceChunk.Filename)
                Writer.WriteAttributeString("inventoryName", FrontendTextStyleResourceChunk.InventoryName)
                WriteEndElement(Writer)
            End If
        Next
        WriteEndElement(Writer)

        WriteEndElement(Writer)

        Writer.WriteStartElement("Layers")
        For Each Child As Pure3D.Chunk In FrontendPageChunk.Children
            If Child.IsType(Pure3D.Chunk.Types.FrontendLayer, GetType(FrontendLayerChunk)) Then
                Dim FrontendLayerChunk As FrontendLayerChunk = Child
                Writer.WriteStartElement("Layer")
                Writer.WriteAttributeString("Name", FrontendLayerChunk.Name)
                ' Visible and Editable are stored as numbers. Any non-zero value exports as
                ' "true", and the reader turns them back into 1 or 0.
                WriteAttributeBoolean(Writer, "Visible", Not FrontendLayerChunk.Visible = 0)
                WriteAttributeBoolean(Writer, "Editable", Not FrontendLayerChunk.Editable = 0)
                Writer.WriteAttributeString("Alpha", FrontendLayerChunk.Alpha.ToString(CultureInfo.InvariantCulture))

                WriteDrawingElementsElement(Writer, FrontendLayerChunk)

                WriteEndElement(Writer)
            End If
        Next
        WriteEndElement(Writer)

        WriteEndElement(Writer)

        WriteEndDocument(Writer)
    End Sub
    ''' <summary>
    ''' Writes a screen document that lists the screen's page file names in stored order, duplicates
    ''' included. Every page is marked export="true".
    ''' </summary>
    Public Shared Sub WriteScreenDocument(ByVal Writer As XmlWriter, ByVal FrontendScreenChunk As FrontendScreenChunk)
        WriteStartDocument(Writer)

        Writer.WriteStartElement("Screen")
        WriteValue(Writer, "Version", "0")
        Writer.WriteStartElement("Pages")
        For Each PageName As String In FrontendScreenChunk.PageNames
            Writer.WriteStartElement("Page")
            Writer.WriteAttributeString("file", PageName)
            Writer.WriteAttributeString("export", "true")
            WriteEndElement(Writer)
        Next
        WriteEndElement(Writer)
        WriteEndElement(Writer)

        WriteEndDocument(Writer)
    End Sub
    ''' <summary>
    ''' Writes the project document: resolution, platform, the three relative folder paths and one
    ''' Screen entry per screen child. Page children are not listed here, because pages are reached
    ''' through the screen documents.
    ''' </summary>
    Public Shared Sub WriteProjectDocument(ByVal Writer As XmlWriter, ByVal FrontendProjectChunk As FrontendProjectChunk)
        WriteStartDocument(Writer)

        Writer.WriteStartElement("Project")
        WriteValue(Writer, "Version", "0")

        Writer.WriteStartElement("Resolution")
        Writer.WriteAttributeString("width", FrontendProjectChunk.ResolutionX.ToString(CultureInfo.InvariantCulture))
        Writer.WriteAttributeString("height", FrontendProjectChunk.ResolutionY.ToString(CultureInfo.InvariantCulture))
        WriteEndElement(Writer)

        WriteValue(Writer, "Platform", FrontendProjectChunk.Platform)
        WriteValue(Writer, "ScreenPath", FrontendProjectChunk.ScreenPath)
        WriteValue(Writer, "PagePath", FrontendProjectChunk.PagePath)
        WriteValue(Writer, "ResourcePath", FrontendProjectChunk.ResourcePath)

        Writer.WriteStartElement("Screens")
        For Each Child As Pure3D.Chunk In FrontendProjectChunk.Children
            If Child.IsType(Pure3D.Chunk.Types.FrontendScreen, GetType(FrontendScreenChunk)) Then
                Dim FrontendScreenChunk As FrontendScreenChunk = Child
                ' Screen chunks made by the loader are named with the full path they were loaded
                ' from. Only the file name part goes into the project, so a chunk named
                ' "a\b\Main.xml" is written as file="Main.xml". The loader rebuilds the full path
                ' by joining the project folder, ScreenPath and this name.
                Dim ScreenFilename As String = IO.Path.GetFileName(FrontendScreenChunk.Name)

                Writer.WriteStartElement("Screen")
                Writer.WriteAttributeString("file", ScreenFilename)
                WriteEndElement(Writer)
            End If
        Next

        WriteEndElement(Writer)

        WriteEndElement(Writer)

        WriteEndDocument(Writer)
    End Sub
    ''' <summary>
    ''' Copies the project's scalar settings from the root element into the chunk, then raises
    ''' OnDataChanged once after all fields are set. Children are not touched. If an element or
    ''' attribute is missing, SelectSingleNode or Attributes returns Nothing and the following
    ''' .Value access throws NullReferenceException. In that case the fields assigned before the
    ''' throw keep their new values.
    ''' </summary>
    Public Shared Sub UpdateFrontendProjectChunk(ByVal FrontendProjectChunk As FrontendProjectChunk, ByVal ProjectElement As XmlElement, ByVal ChangeReason As ChangeReasons)
        Dim Node As XmlNode
        Dim DataNode As XmlNode

        Node = ProjectElement.SelectSingleNode("Resolution")
        FrontendProjectChunk.ResolutionX = UInteger.Parse(Node.Attributes("width").Value, CultureInfo.InvariantCulture)
        FrontendProjectChunk.ResolutionY = UInteger.Parse(Node.Attributes("height").Value, CultureInfo.InvariantCulture)

        DataNode = ProjectElement.SelectSingleNode("Platform")
        FrontendProjectChunk.Platform = DataNode.Attributes("value").Value

        Dim ScreenPathNode As XmlNode = ProjectElement.SelectSingleNode("ScreenPath")
        FrontendProjectChunk.ScreenPath = ScreenPathNode.Attributes("value").Value
        DataNode = ProjectElement.SelectSingleNode("PagePath")
        FrontendProjectChunk.PagePath = DataNode.Attributes("value").Value

        Dim ResourcePathNode As XmlNode = ProjectElement.SelectSingleNode("ResourcePath")
        FrontendProjectChunk.ResourcePath = ResourcePathNode.Attributes("value").Value

        FrontendProjectChunk.OnDataChanged(ChangeReason)
    End Sub
    ''' <summary>
    ''' Reloads a whole project from a file on disk. When ChangeReason is given, the scalar settings
    ''' are refreshed first. Every screen and page child is then discarded and rebuilt from the
    ''' screen documents the project lists. Other child types are left in place.
    ''' </summary>
    Public Shared Sub UpdateFrontendProjectChunk(ByVal FrontendProjectChunk As FrontendProjectChunk, ByVal Path As String, ByVal ChangeReason As ChangeReasons?)
        Dim ProjectDocument As New XmlDocument
        ' With XmlResolver set to Nothing, the document does not fetch external DTDs or entities
        ' while loading. The screen and page loads below do the same.
        ProjectDocument.XmlResolver = Nothing

        ProjectDocument.Load(Path)

        ' With no reason given, the project's fields, including ScreenPath and PagePath used
        ' below, keep whatever values the chunk already holds.
        If ChangeReason.HasValue Then
            UpdateFrontendProjectChunk(FrontendProjectChunk, ProjectDocument.DocumentElement, ChangeReason.Value)
        End If

        ' The index moves forward only when nothing was removed. This loop depends on Remove
        ' taking the child out of Children, so the next child shifts down into the same index.
        Dim ChildIndex As Integer = 0
        While ChildIndex < FrontendProjectChunk.Children.Count
            If FrontendProjectChunk.Children(ChildIndex).Type = Pure3D.Chunk.Types.FrontendScreen OrElse FrontendProjectChunk.Children(ChildIndex).Type = Pure3D.Chunk.Types.FrontendPage Then
                FrontendProjectChunk.Children(ChildIndex).Remove(Pure3D.ChangeReasons.Delete)
            Else
                ChildIndex += 1
            End If
        End While

        ' The folder part of the project file's path. Screen and page paths are joined onto it
        ' below.
        Dim ProjectPath As String = IO.Path.GetDirectoryName(Path)

        ' PageIndex and Pages are shared by every screen. Pages records which page files are
        ' already loaded, so a page listed by two screens is created only once. PageIndex starts
        ' at 0, so new pages are inserted at the front of the project's children, in the order
        ' they are first met, ahead of any children that were kept.
        Dim PageIndex As Integer = 0
        Dim Pages As New List(Of String)
        For Each ScreenNode As XmlNode In ProjectDocument.DocumentElement.SelectNodes("Screens/Screen")
            ' Plain string concatenation, so ScreenPath must be empty or end with a separator. For
            ' example, a project folder of "C:\p", a ScreenPath of "screens\" and a file of
            ' "a.xml" give "C:\p\screens\a.xml".
            Dim ScreenPath As String = ProjectPath & "\" & FrontendProjectChunk.ScreenPath & ScreenNode.Attributes("file").Value
            Dim ScreenDocument As New XmlDocument
            ScreenDocument.XmlResolver = Nothing

            ScreenDocument.Load(ScreenPath)

            Dim FrontendScreenChunk As New FrontendScreenChunk(FrontendProjectChunk.File, ScreenPath)
            ' ChangeReason is passed as Nothing, so the new screen raises no data-changed event of
            ' its own. Its pages are added to the project inside this call, before the screen
            ' itself is added.
            UpdateFrontendScreenChunk(FrontendScreenChunk, ScreenDocument.DocumentElement, ProjectPath, Pages, FrontendProjectChunk, PageIndex, Nothing)
            ' Screens are appended at the end of the project's children, after the pages inserted
            ' from index 0.
            FrontendScreenChunk.Add(FrontendProjectChunk, -1, Pure3D.ChangeReasons.Create)
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds the screen's page-name list from Pages/Page, in file order and with duplicates
    ''' kept. When Path is not Nothing, it also loads every page file not already named in Pages and
    ''' inserts it into the project at FrontendPageIndex. Because that index is ByRef, the caller's
    ''' position moves forward across screens. When Path is Nothing, only the names are refreshed,
    ''' and AndAlso stops Pages from being read, so Pages may then be Nothing.
    ''' </summary>
    Public Shared Sub UpdateFrontendScreenChunk(ByVal FrontendScreenChunk As FrontendScreenChunk, ByVal ScreenElement As XmlElement, ByVal Path As String, ByVal Pages As List(Of String), ByVal FrontendProjectChunk As FrontendProjectChunk, ByRef FrontendPageIndex As Integer, ByVal ChangeReason As ChangeReasons?)
        FrontendScreenChunk.PageNames.Clear()

        'create the chunks for all of the new pages
        For Each Node As XmlNode In ScreenElement.SelectNodes("Pages/Page")
            Dim PageName As String = Node.Attributes("file").Value
            FrontendScreenChunk.PageNames.Add(PageName)

            If Not Path Is Nothing AndAlso Not Pages.Contains(PageName) Then
                Pages.Add(PageName)

                Dim PageDocument As New XmlDocument
                PageDocument.XmlResolver = Nothing

                ' The page file path is the project folder, a backslash, PagePath and the page
                ' name joined as plain text. PagePath therefore needs its own trailing separator,
                ' just as ScreenPath does.
                PageDocument.Load(Path & "\" & FrontendProjectChunk.PagePath & PageName)

                ' The page chunk is named with the page's file name as written in the screen
                ' document, not a full path. It is filled completely before it is added to the
                ' project.
                Dim FrontendPageChunk As New FrontendPageChunk(FrontendScreenChunk.File, PageName)
                UpdateFrontendPageChunk(FrontendPageChunk, PageDocument.DocumentElement, Nothing)
                FrontendPageChunk.Add(FrontendProjectChunk, FrontendPageIndex, ChangeReasons.Create)

                ' Each new page goes in after the one before it, so pages keep the file's order,
                ' also across later calls that share the index (-1, at the end, stays -1).
                If FrontendPageIndex >= 0 Then
                    FrontendPageIndex += 1
                End If
            End If
        Next

        ' The event is raised only after the name list and any new pages are in place.
        If ChangeReason.HasValue Then
            FrontendScreenChunk.OnDataChanged(ChangeReason.Value)
        End If
    End Sub
    ''' <summary>
    ''' Reads the lowercase words written by WriteAttributeBoolean. The comparison is exact, so
    ''' "True", "1" or an empty string throw rather than being read as a value.
    ''' </summary>
    Public Shared Function ToBoolean(ByVal Value As String) As Boolean
        If Value = "true" Then
            Return True
        ElseIf Value = "false" Then
            Return False
        Else
            Throw New Exception("Unrecognised boolean.")
        End If
    End Function
    ''' <summary>
    ''' Fills the shared bounded-drawable fields from the elements WriteBoundedDrawableElements
    ''' writes. Fields are assigned one by one, so if a later element is bad or missing and throws,
    ''' the fields set before it keep their new values.
    ''' </summary>
    Public Shared Sub UpdateBoundedDrawable(ByVal FrontendBoundedDrawableChunk As FrontendBoundedDrawableChunk, ByVal Node As XmlNode)
        Dim PositionNode As XmlNode = Node.SelectSingleNode("Position")
        ' Positions are parsed as signed integers and dimensions as unsigned. A negative width or
        ' height therefore fails with an OverflowException.
        FrontendBoundedDrawableChunk.PositionX = Integer.Parse(PositionNode.Attributes("x").Value, CultureInfo.InvariantCulture)
        FrontendBoundedDrawableChunk.PositionY = Integer.Parse(PositionNode.Attributes("y").Value, CultureInfo.InvariantCulture)
        Dim DimensionNode As XmlNode = Node.SelectSingleNode("Dimension")
        FrontendBoundedDrawableChunk.DimensionX = UInteger.Parse(DimensionNode.Attributes("width").Value, CultureInfo.InvariantCulture)
        FrontendBoundedDrawableChunk.DimensionY = UInteger.Parse(DimensionNode.Attributes("height").Value, CultureInfo.InvariantCulture)

        Dim JustificationNode As XmlNode = Node.SelectSingleNode("Justification")
        ' Only the lowercase words written on export are accepted. Any other value, including
        ' "Top" or "center", throws.
        If JustificationNode.Attributes("vertical").Value = "top" Then
            FrontendBoundedDrawableChunk.JustificationY = FrontendBoundedDrawableChunk.Justifications.Top
        ElseIf JustificationNode.Attributes("vertical").Value = "bottom" Then
            FrontendBoundedDrawableChunk.JustificationY = FrontendBoundedDrawableChunk.Justifications.Bottom
        ElseIf JustificationNode.Attributes("vertical").Value = "centre" Then
            FrontendBoundedDrawableChunk.JustificationY = FrontendBoundedDrawableChunk.Justifications.Centre
        Else
            Throw New Exception("Unrecognised vertical justification.")
        End If
        If JustificationNode.Attributes("horizontal").Value = "left" Then
            FrontendBoundedDrawableChunk.JustificationX = FrontendBoundedDrawableChunk.Justifications.Left
        ElseIf JustificationNode.Attributes("horizontal").Value = "right" Then
            FrontendBoundedDrawableChunk.JustificationX = FrontendBoundedDrawableChunk.Justifications.Right
        ElseIf JustificationNode.Attributes("horizontal").Value = "centre" Then
            FrontendBoundedDrawableChunk.JustificationX = FrontendBoundedDrawableChunk.Justifications.Centre
        Else
            Throw New Exception("Unrecognised horizontal justification.")
        End If

        Dim ColourNode As XmlNode = Node.SelectSingleNode("Colour")
        ' Color.FromArgb takes alpha first. Each channel must be 0 to 255, or FromArgb throws
        ' ArgumentException.
        FrontendBoundedDrawableChunk.Colour = Color.FromArgb(Integer.Parse(ColourNode.Attributes("alpha").Value, CultureInfo.InvariantCulture), Integer.Parse(ColourNode.Attributes("red").Value, CultureInfo.InvariantCulture), Integer.Parse(ColourNode.Attributes("green").Value, CultureInfo.InvariantCulture), Integer.Parse(ColourNode.Attributes("blue").Value, CultureInfo.InvariantCulture))

        ' The reverse of the export rule: only "normal" is accepted, and it maps to 0.
        Dim TranslucencyNode As XmlNode = Node.SelectSingleNode("Translucency")
        If TranslucencyNode.Attributes("value").Value = "normal" Then
            FrontendBoundedDrawableChunk.Translucency = 0
        Else
            Throw New Exception("Unrecognised translucency.")
        End If

        Dim RotationNode As XmlNode = Node.SelectSingleNode("Rotation")
        FrontendBoundedDrawableChunk.RotationValue = Single.Parse(RotationNode.Attributes("value").Value, CultureInfo.InvariantCulture)
    End Sub
    ''' <summary>
    ''' Reads the DrawingElements child of a layer or group element and adds one chunk per
    ''' recognised element, appended at the end, so document order becomes child order. ChildNodes
    ''' also yields comments and other non-element nodes. Their names match no branch, so they are
    ''' skipped, as are unrecognised element names. If there is no DrawingElements child, the loop
    ''' throws NullReferenceException.
    ''' </summary>
    Public Shared Sub AddDrawingElementChunks(ByVal Chunk As Pure3D.Chunk, ByVal Element As XmlNode)
        Dim DrawingElementsNode As XmlNode = Element.SelectSingleNode("DrawingElements")

        For Each Node As XmlNode In DrawingElementsNode.ChildNodes
            If Node.Name = "Group" Then
                ' The group is built with its name and alpha. Its own children are added by
                ' recursion before the group is attached to its parent, so the subtree is complete
                ' when the parent receives it.
                Dim FrontendGroupChunk As New FrontendGroupChunk(Chunk.File, Node.Attributes("Name").Value, UInteger.Parse(Node.Attributes("Alpha").Value, CultureInfo.InvariantCulture))

                AddDrawingElementChunks(FrontendGroupChunk, Node)

                FrontendGroupChunk.Add(Chunk, -1, Pure3D.ChangeReasons.Create)
            ElseIf Node.Name = "MultiSprite" Then
                Dim FrontendMultiSpriteChunk As New FrontendMultiSpriteChunk(Chunk.File, Node.Attributes("Name").Value)

                UpdateBoundedDrawable(FrontendMultiSpriteChunk, Node)

                Dim ImageIndex As XmlNode = Node.SelectSingleNode("CurrentIndex")

                For Each ImageNode As XmlNode In Node.SelectNodes("Images/Image")
                    FrontendMultiSpriteChunk.ImageNames.Add(ImageNode.Attributes("name").Value)
                Next

                FrontendMultiSpriteChunk.Add(Chunk, -1, Pure3D.ChangeReasons.Create)
            ElseIf Node.Name = "Sprite" Then
                Dim FrontendMultiSpriteChunk As New FrontendMultiSpriteChunk(Chunk.File, Node.Attributes("Name").Value)

                UpdateBoundedDrawable(FrontendMultiSpriteChunk, Node)

                Dim ImageNode As XmlNode = Node.SelectSingleNode("Image")
                FrontendMultiSpriteChunk.ImageNames.Add(ImageNode.Attributes("name").Value)

                FrontendMultiSpriteChunk.Add(Chunk, -1, Pure3D.ChangeReasons.Create)
            ElseIf Node.Name = "MultiText" Then
                Dim FrontendMultiTextChunk As New FrontendMultiTextChunk(Chunk.File, Node.Attributes("Name").Value)

                UpdateBoundedDrawable(FrontendMultiTextChunk, Node)

                Dim TextStyleNode As XmlNode = Node.SelectSingleNode("TextStyle")
                FrontendMultiTextChunk.TextStyleName = TextStyleNode.Attributes("name").Value

                Dim ShadowNode As XmlNode = Node.SelectSingleNode("Shadow")
                ' Shadow enabled is kept as a number: "true" becomes 1 and "false" becomes 0. Any
                ' other text throws in ToBoolean.
                FrontendMultiTextChunk.ShadowEnabled = If(ToBoolean(ShadowNode.Attributes("enabled").Value), 1, 0)
                FrontendMultiTextChunk.ShadowColour = Color.FromArgb(Integer.Parse(ShadowNode.Attributes("alpha").Value, CultureInfo.InvariantCulture), Integer.Parse(ShadowNode.Attributes("red").Value, CultureInfo.InvariantCulture), Integer.Parse(ShadowNode.Attributes("green").Value, CultureInfo.InvariantCulture), Integer.Parse(ShadowNode.Attributes("blue").Value, CultureInfo.InvariantCulture))
                FrontendMultiTextChunk.ShadowOffsetX = Integer.Parse(ShadowNode.Attributes("x").Value, CultureInfo.InvariantCulture)
                FrontendMultiTextChunk.ShadowOffsetY = Integer.Parse(ShadowNode.Attributes("y").Value, CultureInfo.InvariantCulture)

                Dim IndexNode As XmlNode = Node.SelectSingleNode("CurrentIndex")
                ' CurrentText is parsed as an unsigned integer, so a negative index fails with an
                ' OverflowException. Nothing here compares it to the number of strings read below.
                FrontendMultiTextChunk.CurrentText = UInteger.Parse(IndexNode.Attributes("value").Value, CultureInfo.InvariantCulture)

                For Each StringNode As XmlNode In Node.SelectNodes("Strings/String")
                    ' The presence of textBible decides the kind of string. Without it,
                    ' hardCodedString must be present, or reading its Value throws. Each string is
                    ' appended in order, which preserves the list CurrentText points into.
                    Dim TextBibleAttribute As XmlAttribute = StringNode.Attributes("textBible")
                    If Not TextBibleAttribute Is Nothing Then
                        Dim TextBible As String = TextBibleAttribute.Value
                        Dim StringId As String = StringNode.Attributes("stringId").Value

                        Dim FrontendStringTextBibleChunk As New FrontendStringTextBibleChunk(FrontendMultiTextChunk.File, TextBible, StringId)
                        FrontendStringTextBibleChunk.Add(FrontendMultiTextChunk, -1, Pure3D.ChangeReasons.Create)
                    Else
                        Dim HardCodedString As String = StringNode.Attributes("hardCodedString").Value

                        Dim FrontendStringHardCodedChunk As New FrontendStringHardCodedChunk(FrontendMultiTextChunk.File, HardCodedString)
                        FrontendStringHardCodedChunk.Add(FrontendMultiTextChunk, -1, Pure3D.ChangeReasons.Create)
                    End If
                Next

                FrontendMultiTextChunk.Add(Chunk, -1, Pure3D.ChangeReasons.Create)
            ElseIf Node.Name = "Text" Then
                Dim FrontendMultiTextChunk As New FrontendMultiTextChunk(Chunk.File, Node.Attributes("Name").Value)

                UpdateBoundedDrawable(FrontendMultiTextChunk, Node)

                Dim TextStyleNode As XmlNode = Node.SelectSingleNode("TextStyle")
                FrontendMultiTextChunk.TextStyleName = TextStyleNode.Attributes("name").Value

                Dim ShadowNode As XmlNode = Node.SelectSingleNode("Shadow")
                FrontendMultiTextChunk.ShadowEnabled = If(ToBoolean(ShadowNode.Attributes("enabled").Value), 1, 0)
                FrontendMultiTextChunk.ShadowColour = Color.FromArgb(Integer.Parse(ShadowNode.Attributes("alpha").Value, CultureInfo.InvariantCulture), Integer.Parse(ShadowNode.Attributes("red").Value, CultureInfo.InvariantCulture), Integer.Parse(ShadowNode.Attributes("green").Value, CultureInfo.InvariantCulture), Integer.Parse(ShadowNode.Attributes("blue").Value, CultureInfo.InvariantCulture))
                FrontendMultiTextChunk.ShadowOffsetX = Integer.Parse(ShadowNode.Attributes("x").Value, CultureInfo.InvariantCulture)
                FrontendMultiTextChunk.ShadowOffsetY = Integer.Parse(ShadowNode.Attributes("y").Value, CultureInfo.InvariantCulture)

                FrontendMultiTextChunk.CurrentText = 0

                ' Exactly one String child is read here, with no Strings wrapper. If it is
                ' missing, reading its attributes throws NullReferenceException.
                Dim StringNode As XmlNode = Node.SelectSingleNode("String")
                Dim TextBibleAttribute As XmlAttribute = StringNode.Attributes("textBible")
                If Not TextBibleAttribute Is Nothing Then
                    Dim TextBible As String = TextBibleAttribute.Value
                    Dim StringId As String = StringNode.Attributes("stringId").Value

                    Dim FrontendStringTextBibleChunk As New FrontendStringTextBibleChunk(FrontendMultiTextChunk.File, TextBible, StringId)
                    FrontendStringTextBibleChunk.Add(FrontendMultiTextChunk, -1, Pure3D.ChangeReasons.Create)
                Else
                    Dim HardCodedString As String = StringNode.Attributes("hardCodedString").Value

                    Dim FrontendStringHardCodedChunk As New FrontendStringHardCodedChunk(FrontendMultiTextChunk.File, HardCodedString)
                    FrontendStringHardCodedChunk.Add(FrontendMultiTextChunk, -1, Pure3D.ChangeReasons.Create)
                End If

                FrontendMultiTextChunk.Add(Chunk, -1, Pure3D.ChangeReasons.Create)
            ElseIf Node.Name = "Polygon" Then
                ' Polygons skip UpdateBoundedDrawable because they have no position, size or
                ' rotation elements.
                Dim FrontendPolygonChunk As New FrontendPolygonChunk(Chunk.File, Node.Attributes("Name").Value)

                Dim TranslucencyNode As XmlNode = Node.SelectSingleNode("Translucency")
                If TranslucencyNode.Attributes("value").Value = "normal" Then
                    FrontendPolygonChunk.Translucency = 0
                Else
                    Throw New Exception("Unrecognised translucency.")
                End If

                ' Each vertex adds one point and one colour, so Points and Colours grow in step. A
                ' vertex of "x=10 y=20" becomes the Vector3 (10, 20, 0).
                For Each VertexNode As XmlNode In Node.SelectNodes("Vertexes/Vertex")
                    Dim PositionNode As XmlNode = VertexNode.SelectSingleNode("Position")
                    FrontendPolygonChunk.Points.Add(New Vector3(Single.Parse(PositionNode.Attributes("x").Value, CultureInfo.InvariantCulture), Single.Parse(PositionNode.Attributes("y").Value, CultureInfo.InvariantCulture), 0))
                    Dim ColourNode As XmlNode = VertexNode.SelectSingleNode("Colour")
                    FrontendPolygonChunk.Colours.Add(Color.FromArgb(Integer.Parse(ColourNode.Attributes("alpha").Value, CultureInfo.InvariantCulture), Integer.Parse(ColourNode.Attributes("red").Value, CultureInfo.InvariantCulture), Integer.Parse(ColourNode.Attributes("green").Value, CultureInfo.InvariantCulture), Integer.Parse(ColourNode.Attributes("blue").Value, CultureInfo.InvariantCulture)))
                Next

                FrontendPolygonChunk.Add(Chunk, -1, Pure3D.ChangeReasons.Create)
            ElseIf Node.Name = "Pure3dObject" Then
                Dim FrontendPure3DObjectChunk As New FrontendPure3DObjectChunk(Chunk.File, Node.Attributes("Name").Value)

                UpdateBoundedDrawable(FrontendPure3DObjectChunk, Node)

                ' The Pure3dFile "name" attribute supplies InventoryName, mirroring what the
                ' export writes.
                Dim Pure3DFileNode As XmlNode = Node.SelectSingleNode("Pure3dFile")

                FrontendPure3DObjectChunk.InventoryName = Pure3DFileNode.Attributes("name").Value

                FrontendPure3DObjectChunk.Add(Chunk, -1, Pure3D.ChangeReasons.Create)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds a page from its XML: it reads the resolution, then raises OnDataChanged if a reason
    ''' is given, before the children are replaced. After that, every resource and layer child is
    ''' removed, and new ones are appended in a fixed order: images, Pure3D files, text bibles, text
    ''' styles, then layers. Children of other types are kept, and they end up ahead of the rebuilt
    ''' ones.
    ''' </summary>
    Public Shared Sub UpdateFrontendPageChunk(ByVal FrontendPageChunk As FrontendPageChunk, ByVal PageElement As XmlElement, ByVal ChangeReason As ChangeReasons?)
        Dim Node As XmlNode

        Node = PageElement.SelectSingleNode("Resolution")
        FrontendPageChunk.ResolutionX = UInteger.Parse(Node.Attributes("width").Value, CultureInfo.InvariantCulture)
        FrontendPageChunk.ResolutionY = UInteger.Parse(Node.Attributes("height").Value, CultureInfo.InvariantCulture)

        If ChangeReason.HasValue Then
            FrontendPageChunk.OnDataChanged(ChangeReason.Value)
        End If

        'kill off the old resource chunks
        Dim ChildIndex As Integer = 0
        ' As in the project loader, the index advances only when the current child stays. Remove
        ' must take the child out of Children for this loop to move forward.
        While ChildIndex < FrontendPageChunk.Children.Count
            If FrontendPageChunk.Children(ChildIndex).Type = Pure3D.Chunk.Types.FrontendImageResource OrElse FrontendPageChunk.Children(ChildIndex).Type = Pure3D.Chunk.Types.FrontendPure3DResource OrElse FrontendPageChunk.Children(ChildIndex).Type = Pure3D.Chunk.Types.FrontendTextBibleResource OrElse FrontendPageChunk.Children(ChildIndex).Type = Pure3D.Chunk.Types.FrontendTextStyleResource OrElse FrontendPageChunk.Children(ChildIndex).Type = Pure3D.Chunk.Types.FrontendLayer Then
                FrontendPageChunk.Children(ChildIndex).Remove(Pure3D.ChangeReasons.Delete)
            Else
                ChildIndex += 1
            End If
        End While

        Dim ResourcesNode As XmlNode = PageElement.SelectSingleNode("Resources")

        'add the new image resource chunks
        For Each ImageNode As XmlNode In ResourcesNode.SelectNodes("Images/Image")
            ' Image resources keep their name and the file path from the "data" attribute, which
            ' is the pair WritePageDocument emits.
            Dim FrontendImageResourceChunk As New FrontendImageResourceChunk(FrontendPageChunk.File, ImageNode.Attributes("name").Value, ImageNode.Attributes("data").Value)
            FrontendImageResourceChunk.Add(FrontendPageChunk, -1, Pure3D.ChangeReasons.Create)
        Next

        For Each MovieClipNode As XmlNode In ResourcesNode.SelectNodes("MovieClips/MovieClip")
        Next

        'add the new pure3d resource chunks
        For Each Pure3dFileNode As XmlNode In ResourcesNode.SelectNodes("Pure3dFiles/Pure3dFile")
            ' All five attributes are required. A missing one makes the corresponding .Value
            ' access throw before any chunk for that entry is created.
            Dim FrontendPure3DResourceChunk As New FrontendPure3DResourceChunk(FrontendPageChunk.File, Pure3dFileNode.Attributes("name").Value, Pure3dFileNode.Attributes("data").Value, Pure3dFileNode.Attributes("Pure3dInventoryName").Value, Pure3dFileNode.Attributes("Pure3dCameraName").Value, Pure3dFileNode.Attributes("Pure3dAnimationName").Value)
            FrontendPure3DResourceChunk.Add(FrontendPageChunk, -1, Pure3D.ChangeReasons.Create)
        Next

        'add the new text bible resource chunks
        For Each TextBibleNode As XmlNode In ResourcesNode.SelectNodes("TextBibles/TextBible")
            Dim FrontendTextBibleResourceChunk As New FrontendTextBibleResourceChunk(FrontendPageChunk.File, TextBibleNode.Attributes("name").Value, TextBibleNode.Attributes("data").Value, TextBibleNode.Attributes("inventoryName").Value)
            FrontendTextBibleResourceChunk.Add(FrontendPageChunk, -1, Pure3D.ChangeReasons.Create)
        Next

        'add the new text style resource chunks
        For Each TextStyleNode As XmlNode In ResourcesNode.SelectNodes("TextStyles/TextStyle")
            Dim FrontendTextStyleResourceChunk As New FrontendTextStyleResourceChunk(FrontendPageChunk.File, TextStyleNode.Attributes("name").Value, TextStyleNode.Attributes("data").Value, TextStyleNode.Attributes("inventoryName").Value)
            FrontendTextStyleResourceChunk.Add(FrontendPageChunk, -1, Pure3D.ChangeReasons.Create)
        Next

        'add the new layers
        For Each LayerNode As XmlNode In PageElement.SelectNodes("Layers/Layer")
            ' Visible and Editable become 1 or 0 through ToBoolean, and Alpha is parsed as
            ' unsigned. The layer's drawing elements are attached before the layer is added to the
            ' page, so the page receives a complete subtree.
            Dim FrontendLayerChunk As New FrontendLayerChunk(FrontendPageChunk.File, LayerNode.Attributes("Name").Value, If(ToBoolean(LayerNode.Attributes("Visible").Value), 1, 0), If(ToBoolean(LayerNode.Attributes("Editable").Value), 1, 0), UInteger.Parse(LayerNode.Attributes("Alpha").Value, CultureInfo.InvariantCulture))

            AddDrawingElementChunks(FrontendLayerChunk, LayerNode)

            FrontendLayerChunk.Add(FrontendPageChunk, -1, Pure3D.ChangeReasons.Create)
        Next
    End Sub
End Class
End Namespace
