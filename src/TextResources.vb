Namespace Global.App.Text

    ''' <summary>Texts of the forms, messages and fixed names used by the plug-in.</summary>
    Friend Class TextResources

        ''' <summary>
        ''' Each LoadText function takes no input and returns one fixed literal. .NET interns string
        ''' literals, so repeated calls return the same string instance. Texts 0 to 7 are display
        ''' names for the kinds of outside reference: data links, xrefs, three underlay formats,
        ''' raster images, and data extraction files and folders.
        ''' </summary>
        Public Shared Function LoadText0() As String
            Return "Data link"
        End Function
        Public Shared Function LoadText1() As String
            Return "Xref"
        End Function
        Public Shared Function LoadText2() As String
            Return "PDF"
        End Function
        Public Shared Function LoadText3() As String
            Return "DGN"
        End Function
        Public Shared Function LoadText4() As String
            Return "Raster image"
        End Function
        Public Shared Function LoadText5() As String
            Return "DWF"
        End Function
        Public Shared Function LoadText6() As String
            Return "Extraction file"
        End Function
        Public Shared Function LoadText7() As String
            Return "Extraction folder"
        End Function
        Public Shared Function LoadText8() As String
            Return String.Empty
        End Function
        Public Shared Function LoadText9() As String
            ' This is the bare extension word, with no dot and no wildcard. Contrast ".dxe" in
            ' text 178, which keeps its dot, and the "*.dwg" pattern in text 227.
            Return "dwg"
        End Function
        Public Shared Function LoadText10() As String
            Return "!"
        End Function
        Public Shared Function LoadText11() As String
            Return "Erased"
        End Function
        Public Shared Function LoadText12() As String
            Return "Updated"
        End Function
        Public Shared Function LoadText13() As String
            ' Texts 13 to 18, 20 and 21 all end in a period and a space, so they can be joined
            ' back to back. For example, "Unloaded. " & "Path changed. " gives "Unloaded. Path
            ' changed. ", with one trailing space left at the end. Texts 11 and 12 are bare status
            ' words without that ending.
            Return "Attach type changed. "
        End Function
        Public Shared Function LoadText14() As String
            Return "Attach type not changed. "
        End Function
        Public Shared Function LoadText15() As String
            Return "Unloaded. "
        End Function
        Public Shared Function LoadText16() As String
            Return "Reloaded. "
        End Function
        Public Shared Function LoadText17() As String
            Return "Path changed. "
        End Function
        Public Shared Function LoadText18() As String
            Return "Renamed. "
        End Function
        Public Shared Function LoadText19() As String
            ' A single vertical bar. In AutoCAD, the names of xref-dependent symbols such as
            ' layers join the xref name and the symbol name with this character, as in
            ' "PLAN|WALLS".
            Return "|"
        End Function
        Public Shared Function LoadText20() As String
            Return "Bound. "
        End Function
        Public Shared Function LoadText21() As String
            Return "Bound as insert. "
        End Function
        Public Shared Function LoadText22() As String
            ' The leading underscore tells AutoCAD to take the command by its English name,
            ' whatever language the installation uses.
            Return "_reload"
        End Function
        Public Shared Function LoadText23() As String
            ' Texts 23 to 36 are labels for DWG file formats, oldest first. A DWG format keeps the
            ' name of the release that introduced it, and later releases may write the same
            ' format. So "2013" can describe files saved by newer releases too. Texts 35 and 36
            ' are the two labels for anything outside this list.
            Return "R2.2/R2.5"
        End Function
        Public Shared Function LoadText24() As String
            Return "R2.6"
        End Function
        Public Shared Function LoadText25() As String
            Return "R9"
        End Function
        Public Shared Function LoadText26() As String
            Return "R10"
        End Function
        Public Shared Function LoadText27() As String
            Return "R11/R12"
        End Function
        Public Shared Function LoadText28() As String
            Return "R13"
        End Function
        Public Shared Function LoadText29() As String
            Return "R14"
        End Function
        Public Shared Function LoadText30() As String
            Return "2000"
        End Function
        Public Shared Function LoadText31() As String
            Return "2004"
        End Function
        Public Shared Function LoadText32() As String
            Return "2007"
        End Function
        Public Shared Function LoadText33() As String
            Return "2010"
        End Function
        Public Shared Function LoadText34() As String
            Return "2013"
        End Function
        Public Shared Function LoadText35() As String
            Return "Newer than 2013"
        End Function
        Public Shared Function LoadText36() As String
            Return "Older or unknown"
        End Function
        Public Shared Function LoadText37() As String
            Return "File is locked or read-only"
        End Function
        Public Shared Function LoadText38() As String
            ' The asterisks at both ends make this a wildcard pattern. It matches any text
            ' containing UDL, in the style of VB's Like operator or AutoCAD's wcmatch. Text 39 is
            ' the readable label shown for the same thing.
            Return "*UDL*"
        End Function
        Public Shared Function LoadText39() As String
            Return "UDL connection"
        End Function
        Public Shared Function LoadText40() As String
            ' Texts 40 and 41 have a space at both ends so they fit between a name and an error
            ' text. For example, "A.dwg" & " Reference error: " & "not found" reads "A.dwg
            ' Reference error: not found".
            Return " Reference error: "
        End Function
        Public Shared Function LoadText41() As String
            Return " Underlay error: "
        End Function
        Public Shared Function LoadText42() As String
            ' The vbLf at the start of texts 42 to 45, 161, 224 and 233 is a bare line feed, not a
            ' CR+LF pair. AutoCAD's Editor.WriteMessage adds no line break of its own, so this
            ' character is what puts each message on a fresh command-line line.
            Return vbLf & "Data link not updated: "
        End Function
        Public Shared Function LoadText43() As String
            Return vbLf & "Xref not updated: "
        End Function
        Public Shared Function LoadText44() As String
            Return vbLf & "Raster image not updated: "
        End Function
        Public Shared Function LoadText45() As String
            Return vbLf & "Data links could not be refreshed."
        End Function
        Public Shared Function LoadText46() As String
            ' Texts 46 to 48 describe three save states of a drawing: changed in memory but not
            ' written, untouched, and written to disk.
            Return "Changed in the open drawing, not saved"
        End Function
        Public Shared Function LoadText47() As String
            Return "No changes"
        End Function
        Public Shared Function LoadText48() As String
            Return "Saved"
        End Function
        Public Shared Function LoadText55() As String
            ' A line feed alone, the same character that the vbLf constant gives.
            Return vbLf
        End Function
        Public Shared Function LoadText56() As String
            ' From here to text 147, words such as CancelButton, TabPage1, DgvDrawings and
            ' ColStatus read as identifiers of form controls and grid columns. The nearby words
            ' are their captions or tooltips. Identifiers and captions are separate entries, so
            ' editing a caption leaves the identifier text unchanged.
            Return "CancelButton"
        End Function
        Public Shared Function LoadText57() As String
            Return "Cancel"
        End Function
        Public Shared Function LoadText68() As String
            Return "New name"
        End Function
        Public Shared Function LoadText102() As String
            Return "Edit..."
        End Function
        Public Shared Function LoadText103() As String
            Return "OkButton"
        End Function
        Public Shared Function LoadText104() As String
            Return "OK"
        End Function
        Public Shared Function LoadText105() As String
            Return "Apply the changes to the files"
        End Function
        Public Shared Function LoadText106() As String
            Return "TabControl"
        End Function
        Public Shared Function LoadText107() As String
            Return "TabPage1"
        End Function
        Public Shared Function LoadText108() As String
            Return "Drawings"
        End Function
        Public Shared Function LoadText109() As String
            Return "DgvDrawings"
        End Function
        Public Shared Function LoadText110() As String
            Return "Drawing"
        End Function
        Public Shared Function LoadText111() As String
            Return "ColDrawings"
        End Function
        Public Shared Function LoadText112() As String
            Return "Open status"
        End Function
        Public Shared Function LoadText113() As String
            Return "ColDwgOpenStatus"
        End Function
        Public Shared Function LoadText114() As String
            Return "Save status"
        End Function
        Public Shared Function LoadText115() As String
            Return "ColDwgSaveStatus"
        End Function
        Public Shared Function LoadText116() As String
            Return "Version"
        End Function
        Public Shared Function LoadText117() As String
            Return "ColDwgVer"
        End Function
        Public Shared Function LoadText118() As String
            Return "TabPage2"
        End Function
        Public Shared Function LoadText119() As String
            Return "References"
        End Function
        Public Shared Function LoadText120() As String
            Return "DgvFilePaths"
        End Function
        Public Shared Function LoadText121() As String
            Return "Parent drawing"
        End Function
        Public Shared Function LoadText122() As String
            Return "ColParentDrawings"
        End Function
        Public Shared Function LoadText123() As String
            Return "Type"
        End Function
        Public Shared Function LoadText124() As String
            Return "ColObjectType"
        End Function
        Public Shared Function LoadText125() As String
            Return "Name"
        End Function
        Public Shared Function LoadText126() As String
            Return "ColObjectName"
        End Function
        Public Shared Function LoadText127() As String
            Return "Existing path"
        End Function
        Public Shared Function LoadText128() As String
            Return "ColExistingPath"
        End Function
        Public Shared Function LoadText129() As String
            Return "New path"
        End Function
        Public Shared Function LoadText130() As String
            ' The identifier says Fixed while the caption says New. ColFixedName, two texts below,
            ' has no caption next to it, unlike most of its neighbours.
            Return "ColFixedPath"
        End Function
        Public Shared Function LoadText131() As String
            Return "ColFixedName"
        End Function
        Public Shared Function LoadText132() As String
            Return "Status"
        End Function
        Public Shared Function LoadText133() As String
            Return "ColStatus"
        End Function
        Public Shared Function LoadText134() As String
            Return "Attachment"
        End Function
        Public Shared Function LoadText135() As String
            Return "ColAttach"
        End Function
        Public Shared Function LoadText136() As String
            Return "ToRelativeButton"
        End Function
        Public Shared Function LoadText137() As String
            Return "To relative"
        End Function
        Public Shared Function LoadText138() As String
            Return "Make the selected paths relative"
        End Function
        Public Shared Function LoadText139() As String
            Return "ToAbsButton"
        End Function
        Public Shared Function LoadText140() As String
            Return "To absolute"
        End Function
        Public Shared Function LoadText141() As String
            Return "Make the selected paths absolute"
        End Function
        Public Shared Function LoadText142() As String
            Return "EditButton"
        End Function
        Public Shared Function LoadText143() As String
            Return "OpenDrawingButton"
        End Function
        Public Shared Function LoadText144() As String
            Return "Open drawing"
        End Function
        Public Shared Function LoadText145() As String
            Return "OpenFolderButton"
        End Function
        Public Shared Function LoadText146() As String
            Return "Open folder"
        End Function
        Public Shared Function LoadText147() As String
            Return "DrawingPathsForm"
        End Function
        Public Shared Function LoadText148() As String
            Return "Outside references"
        End Function
        Public Shared Function LoadText149() As String
            Return "Load error: "
        End Function
        Public Shared Function LoadText150() As String
            Return "Opened, no references"
        End Function
        Public Shared Function LoadText151() As String
            Return "Opened"
        End Function
        Public Shared Function LoadText152() As String
            Return "No drawing was changed."
        End Function
        Public Shared Function LoadText153() As String
            ' "Attached" and "Overlay" name the two xref attachment kinds. Texts 155, 167 and 169
            ' start with a comma and a space so they can be appended to a status word: "Overlay" &
            ' ", unloaded" gives "Overlay, unloaded". Texts 156 and 157 are the standalone forms.
            Return "Attached"
        End Function
        Public Shared Function LoadText154() As String
            Return "Overlay"
        End Function
        Public Shared Function LoadText155() As String
            Return ", unloaded"
        End Function
        Public Shared Function LoadText156() As String
            Return "Unloaded"
        End Function
        Public Shared Function LoadText157() As String
            Return "Loaded"
        End Function
        Public Shared Function LoadText158() As String
            Return "Processing extraction file: "
        End Function
        Public Shared Function LoadText159() As String
            Return "Processing drawing: "
        End Function
        Public Shared Function LoadText160() As String
            ' The count 10 is written into the literal, not formatted in. Showing a different
            ' count means editing this text by hand.
            Return "The trial processes at most 10 drawings per run."
        End Function
        Public Shared Function LoadText161() As String
            Return vbLf & "Drawing not processed: "
        End Function
        Public Shared Function LoadText162() As String
            Return "Close"
        End Function
        Public Shared Function LoadText163() As String
            Return "Some underlays were renamed. Reopen those drawings to check them."
        End Function
        Public Shared Function LoadText164() As String
            Return "Paths in data extraction files were not made relative."
        End Function
        Public Shared Function LoadText165() As String
            Return "Unused"
        End Function
        Public Shared Function LoadText166() As String
            Return "Unchanged"
        End Function
        Public Shared Function LoadText167() As String
            Return ", unchanged"
        End Function
        Public Shared Function LoadText168() As String
            Return "Not found"
        End Function
        Public Shared Function LoadText169() As String
            Return ", not found"
        End Function
        Public Shared Function LoadText170() As String
            ' A lone asterisk. Texts 171 to 177 are action words marked with one. Only "*Detach"
            ' has no leading space; the rest start with a space so they read correctly after
            ' another word. For example, "*Detach" & " *Reload" gives "*Detach *Reload".
            Return "*"
        End Function
        Public Shared Function LoadText171() As String
            Return "*Detach"
        End Function
        Public Shared Function LoadText172() As String
            Return " *Attach"
        End Function
        Public Shared Function LoadText173() As String
            Return " *Overlay"
        End Function
        Public Shared Function LoadText174() As String
            Return " *Bind"
        End Function
        Public Shared Function LoadText175() As String
            Return " *Insert"
        End Function
        Public Shared Function LoadText176() As String
            Return " *Reload"
        End Function
        Public Shared Function LoadText177() As String
            Return " *Unload"
        End Function
        Public Shared Function LoadText178() As String
            ' The dot is included, which matches what Path.GetExtension returns. For "Table.dxe"
            ' that is ".dxe", so the two compare directly, provided the comparison ignores case.
            Return ".dxe"
        End Function
        Public Shared Function LoadText179() As String
            ' Texts 179 to 181 form an Explorer call. explorer.exe given the argument
            ' /select,"path" opens the containing folder with that file highlighted. Text 180
            ' opens the quote, and text 181 closes it.
            Return "explorer.exe"
        End Function
        Public Shared Function LoadText180() As String
            Return "/select,"""
        End Function
        Public Shared Function LoadText181() As String
            ' In VB, four quote characters in a row make a one-character string: a single double
            ' quote. With text 180 it wraps a path, as in /select,"C:\Plans\A.dwg".
            Return """"
        End Function
        Public Shared Function LoadText182() As String
            Return "Could not open "
        End Function
        Public Shared Function LoadText183() As String
            ' A colon and a space, used to separate a name from the message after it. With text
            ' 182 it can form "Could not open A.dwg: " followed by an error text.
            Return ": "
        End Function
        Public Shared Function LoadText184() As String
            Return "Select one or more rows first."
        End Function
        Public Shared Function LoadText185() As String
            Return "Edit failed: "
        End Function
        Public Shared Function LoadText186() As String
            Return "Source and target are both the fixed path. Choose another option."
        End Function
        Public Shared Function LoadText187() As String
            ' A single period, the closing punctuation of a sentence.
            Return "."
        End Function
        Public Shared Function LoadText222() As String
            Return "Licensed"
        End Function
        Public Shared Function LoadText223() As String
            Return "Select a folder with drawings"
        End Function
        Public Shared Function LoadText224() As String
            Return vbLf & "Could not preset the folder: "
        End Function
        Public Shared Function LoadText225() As String
            Return "Could not show the folder dialog: "
        End Function
        Public Shared Function LoadText226() As String
            Return "Searching for drawings..."
        End Function
        Public Shared Function LoadText227() As String
            ' This is a file search pattern. Passed to .NET's Directory.GetFiles or EnumerateFiles
            ' on Windows, a pattern with a three-letter extension also matches longer extensions
            ' that start with those letters.
            Return "*.dwg"
        End Function
        Public Shared Function LoadText228() As String
            Return "Search failed: "
        End Function
        Public Shared Function LoadText229() As String
            ' Texts 229 and 230 use the WinForms file dialog Filter format: a description, a
            ' vertical bar, then the pattern. Filters are combined with one more bar, as in
            ' "Drawings (*.dwg)|*.dwg|Data extraction files (*.dxe)|*.dxe".
            Return "Drawings (*.dwg)|*.dwg"
        End Function
        Public Shared Function LoadText230() As String
            Return "Data extraction files (*.dxe)|*.dxe"
        End Function
        Public Shared Function LoadText231() As String
            ' ACADVER is AutoCAD's read-only system variable holding the program version. Its
            ' value begins with the release number and may carry a suffix, as in "24.1s", so an
            ' exact string match is stricter than a check on the leading number.
            Return "ACADVER"
        End Function
        Public Shared Function LoadText232() As String
            Return "This CAD version is not supported."
        End Function
        Public Shared Function LoadText233() As String
            Return vbLf & "No drawings found."
        End Function
        Public Shared Function LoadText234() As String
            ' The leading space lets a count go in front. In VB, 3 & " file(s) selected." gives "3
            ' file(s) selected.".
            Return " file(s) selected."
        End Function
        Public Shared Function LoadText235() As String
            ' The leading asterisk makes this a wildcard pattern. It matches any name ending in "
            ' (x86)", such as "Program Files (x86)". Text 236 is the same suffix without the
            ' wildcard.
            Return "* (x86)"
        End Function
        Public Shared Function LoadText236() As String
            Return " (x86)"
        End Function
        Public Shared Function LoadText237() As String
            ' In a .NET assembly full name, such as "Name, Version=..., Culture=...,
            ' PublicKeyToken=...", the simple name ends at the first comma.
            Return ","
        End Function
        Public Shared Function LoadText238() As String
            ' The .NET runtime raises assembly-resolve requests for satellite resource assemblies,
            ' whose names end in .resources, and for generated XML serializer assemblies, whose
            ' names end in .XmlSerializers. Often no file by either name exists. Text 240 is the
            ' file extension for an assembly.
            Return ".resources"
        End Function
        Public Shared Function LoadText239() As String
            Return ".XmlSerializers"
        End Function
        Public Shared Function LoadText240() As String
            Return ".dll"
        End Function
        Public Shared Function LoadText241() As String
            ' A bare file name with no folder part.
            Return "SharedDllFolders.txt"
        End Function
        Public Shared Function LoadText242() As String
            ' Texts 242 to 244 are words wrapped in percent signs, the style of Windows
            ' environment variables. This class only returns the text and expands nothing.
            Return "%commonappdata%"
        End Function
        Public Shared Function LoadText243() As String
            Return "%programfiles%"
        End Function
        Public Shared Function LoadText244() As String
            Return "%appdata%"
        End Function
        Public Shared Function LoadText245() As String
            Return "DrawingLinksMaker"
        End Function
        Public Shared Function LoadText246() As String
            Return "SharedDlls"
        End Function

    End Class

End Namespace
