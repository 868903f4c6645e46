' Stand-in for the Windows Script Host COM library (IWshRuntimeLibrary), which can't be had
' off Windows. Only the members that TaskTrayExec calls: WshShellClass.CreateShortcut, the
' shell link (.lnk, the MS-SHLLINK binary format) and the Internet shortcut (.url).
Namespace IWshRuntimeLibrary

    Public Class WshShellClass
        ' A .url gives an IWshURLShortcut, anything else a WshShortcut; either is loaded from the
        ' file where it exists.
        Public Function CreateShortcut(ByVal PathLink As String) As Object
            If Path.GetExtension(PathLink).ToLower = ".url" Then
                Return New IWshURLShortcut(PathLink)
            End If
            ' Any other extension gets a WshShortcut here. WSH's own CreateShortcut accepts only
            ' paths ending in .lnk or .url and raises an error for anything else.
            Return New WshShortcut(PathLink)
        End Function
    End Class

    Public Class IWshURLShortcut
        Public TargetPath As String = ""

        ''' <summary>
        ''' Only TargetPath is read here, from the first line that starts with URL= anywhere in the
        ''' file. WSH's WshURLShortcut also has FullName and Save, which this stub lacks.
        ''' </summary>
        Friend Sub New(ByVal fullName As String)
            If Not File.Exists(fullName) Then Return
            For Each line As String In File.ReadAllLines(fullName)
                If line.StartsWith("URL=", StringComparison.OrdinalIgnoreCase) Then
                    TargetPath = line.Substring(4).Trim
                    Exit For
                End If
            Next
        End Sub
    End Class

    Public Class WshShortcut
        Private Const HasLinkTargetIDList As Integer = &H1
        Private Const HasLinkInfo As Integer = &H2
        Private Const HasName As Integer = &H4
        Private Const HasRelativePath As Integer = &H8
        Private Const HasWorkingDir As Integer = &H10
        Private Const HasArguments As Integer = &H20
        Private Const HasIconLocation As Integer = &H40
        Private Const IsUnicode As Integer = &H80
        Private Shared ReadOnly LinkCLSID As New Guid("00021401-0000-0000-C000-000000000046")

        Private ReadOnly fullName As String
        Private target As String = ""
        Private iconPath As String = ""
        Private iconIndex As Integer
        Public Arguments As String = ""
        Public WorkingDirectory As String = ""

        Friend Sub New(ByVal fullName As String)
            Me.fullName = fullName
            If File.Exists(fullName) Then Load(File.ReadAllBytes(fullName))
        End Sub

        ' A path given in quotes is stored without them, as a shell link holds it.
        Public Property TargetPath() As String
            Get
                Return target
            End Get
            Set(ByVal value As String)
                target = value.Trim(""""c)
            End Set
        End Property

        ' "path,index": the path is kept in the link's string data, the index in its header.
        Public Property IconLocation() As String
            Get
                Return iconPath & "," & iconIndex
            End Get
            Set(ByVal value As String)
                Dim comma As Integer = value.LastIndexOf(","c)
                iconIndex = 0
                If comma >= 0 AndAlso Integer.TryParse(value.Substring(comma + 1), iconIndex) Then
                    value = value.Substring(0, comma)
                End If
                iconPath = value
            End Set
        End Property

        ''' <summary>
        ''' The link written here has no LinkTargetIDList, zero times and zero file attributes. The
        ''' target is kept only as a local base path on a fixed drive. Shortcuts saved by WSH
        ''' normally carry the target's ID list as well.
        ''' </summary>
        Public Sub Save()
            Dim flags As Integer = IsUnicode
            If target <> "" Then flags = flags Or HasLinkInfo
            If WorkingDirectory <> "" Then flags = flags Or HasWorkingDir
            If Arguments <> "" Then flags = flags Or HasArguments
            If iconPath <> "" Then flags = flags Or HasIconLocation

            Using ms As New MemoryStream, w As New BinaryWriter(ms)
                ' ShellLinkHeader
                w.Write(&H4C)
                w.Write(LinkCLSID.ToByteArray)
                w.Write(flags)
                w.Write(0)                  ' FileAttributes
                w.Write(New Byte(23) {})    ' CreationTime, AccessTime, WriteTime
                w.Write(0)                  ' FileSize
                w.Write(iconIndex)
                w.Write(1)                  ' ShowCommand: SW_SHOWNORMAL
                w.Write(New Byte(11) {})    ' HotKey and the reserved fields
                ' LinkInfo: a VolumeID (fixed drive, no label) and the local base path
                If (flags And HasLinkInfo) <> 0 Then
                    Dim basePath As Byte() = Encoding.Default.GetBytes(target)
                    Const headerSize As Integer = &H1C, volumeIDSize As Integer = &H11
                    Dim basePathOffset As Integer = headerSize + volumeIDSize
                    Dim suffixOffset As Integer = basePathOffset + basePath.Length + 1
                    w.Write(suffixOffset + 1)
                    w.Write(headerSize)
                    w.Write(1)              ' VolumeIDAndLocalBasePath
                    w.Write(headerSize)
                    w.Write(basePathOffset)
                    w.Write(0)              ' no CommonNetworkRelativeLink
                    w.Write(suffixOffset)
                    w.Write(volumeIDSize)
                    w.Write(3)              ' DRIVE_FIXED
                    w.Write(0)              ' DriveSerialNumber
                    w.Write(&H10)           ' VolumeLabelOffset
                    w.Write(CByte(0))
                    w.Write(basePath)
                    w.Write(CByte(0))
                    w.Write(CByte(0))       ' empty CommonPathSuffix
                End If
                ' StringData, Unicode, in the order the format sets
                For Each s As String In New String() {WorkingDirectory, Arguments, iconPath}
                    If s <> "" Then
                        w.Write(CUShort(s.Length))
                        w.Write(Encoding.Unicode.GetBytes(s))
                    End If
                Next
                w.Write(0)                  ' TerminalBlock
                File.WriteAllBytes(fullName, ms.ToArray)
            End Using
        End Sub

        Private Sub Load(ByVal data As Byte())
            Using r As New BinaryReader(New MemoryStream(data))
                ' A file that is not a shell link throws InvalidDataException here, as soon as it
                ' is created through CreateShortcut.
                If r.ReadInt32 <> &H4C OrElse New Guid(r.ReadBytes(16)) <> LinkCLSID Then
                    Throw New InvalidDataException("Not a shell link: " & fullName)
                End If
                Dim flags As Integer = r.ReadInt32
                r.BaseStream.Position = 56
                iconIndex = r.ReadInt32
                r.BaseStream.Position = 76
                If (flags And HasLinkTargetIDList) <> 0 Then
                    r.BaseStream.Position += r.ReadUInt16
                End If
                If (flags And HasLinkInfo) <> 0 Then
                    Dim start As Long = r.BaseStream.Position
                    Dim size As Integer = r.ReadInt32
                    Dim headerSize As Integer = r.ReadInt32
                    If (r.ReadInt32 And 1) <> 0 Then
                        r.BaseStream.Position = start + 16
                        Dim basePathOffset As Integer = r.ReadInt32
                        If headerSize >= &H24 Then
                            r.BaseStream.Position = start + 28
                            target = ReadTerminated(data, start + r.ReadInt32, Encoding.Unicode)
                        Else
                            target = ReadTerminated(data, start + basePathOffset, Encoding.Default)
                        End If
                    End If
                    r.BaseStream.Position = start + size
                End If
                Dim unicode As Boolean = (flags And IsUnicode) <> 0
                For Each flag As Integer In New Integer() {HasName, HasRelativePath, HasWorkingDir, HasArguments, HasIconLocation}
                    If (flags And flag) <> 0 Then
                        Dim count As Integer = r.ReadUInt16
                        Dim s As String
                        If unicode Then
                            s = Encoding.Unicode.GetString(r.ReadBytes(count * 2))
                        Else
                            s = Encoding.Default.GetString(r.ReadBytes(count))
                        End If
                        ' The name (description) and relative path are read only to move past
                        ' them, so this stub offers no Description, unlike WSH's WshShortcut.
                        Select Case flag
                            Case HasWorkingDir : WorkingDirectory = s
                            Case HasArguments : Arguments = s
                            Case HasIconLocation : iconPath = s
                        End Select
                    End If
                Next
            End Using
        End Sub

        Private Shared Function ReadTerminated(ByVal data As Byte(), ByVal offset As Long, ByVal enc As Encoding) As String
            Dim width As Integer = If(enc Is Encoding.Unicode, 2, 1)
            Dim last As Long = offset
            Do While last + width <= data.Length AndAlso (data(CInt(last)) <> 0 OrElse (width = 2 AndAlso data(CInt(last) + 1) <> 0))
                last += width
            Loop
            Return enc.GetString(data, CInt(offset), CInt(last - offset))
        End Function
    End Class

End Namespace
