' Loads pictures and fonts from files, named resources, modules or bitmaps embedded in the
' assembly, and hands them out either as objects or as integer ids kept in one shared registry.
' Each ...Number method passes its loaded object through AddResource, which issues ascending ids
' from 1 and gives 0 for a null result. GetResource, the integer overloads of the MImg and Vis
' functions, and the free functions then resolve objects from those ids. Freeing by id removes the
' registry entry before disposing the object, so the id stops resolving afterwards.
' GetObjectAsImage turns System.Drawing bitmaps or icons into 16-unit-high WPF Image controls,
' optionally paired with a caption.
Imports System.Windows

Namespace Windows
Public Class SalResource
    ''' <summary>
    ''' Each VTPIC_ value is a key that GetVTPIC_FileName maps to the name of an embedded bitmap;
    ''' VisPicLoad takes these keys as the resource name when the module name matches the vti
    ''' pattern.
    ''' </summary>
    Public Const VTPIC_BookClosed As String = "bkclosed"
    Public Const VTPIC_BookOpen As String = "bkopen"
    Public Const VTPIC_BookShelf2 As String = "bkshelf2"
    Public Const VTPIC_BookShelf3 As String = "bkshelf3"
    Public Const VTPIC_CheckBlack As String = "chkblk"
    Public Const VTPIC_CheckWhite As String = "chkwht"
    Public Const VTPIC_Desktop As String = "desktop"
    Public Const VTPIC_DiamondBlackClosed As String = "diablkc"
    Public Const VTPIC_DiamondBlackOpen As String = "diablko"
    Public Const VTPIC_DiamondWhiteClosed As String = "diawhtc"
    Public Const VTPIC_DiamondWhiteOpen As String = "diawhto"
    Public Const VTPIC_DriveCDROM As String = "drvcd2"
    Public Const VTPIC_DriveCDROM2 As String = "drvcd3"
    Public Const VTPIC_DriveFloppy As String = "drvflop2"
    Public Const VTPIC_DriveFixed As String = "drvhard2"
    Public Const VTPIC_DriveNetwork As String = "drvnet2"
    Public Const VTPIC_DriveNetworkX As String = "drvnetx"
    Public Const VTPIC_DriveRAM As String = "drvram2"
    Public Const VTPIC_Empty As String = "empty"
    Public Const VTPIC_FileAllOther As String = "fileall"
    Public Const VTPIC_FileDocuments As String = "filedoc"
    Public Const VTPIC_FilePrograms As String = "fileprog"
    Public Const VTPIC_FileSystem As String = "filesys"
    Public Const VTPIC_Folder As String = "fdr"
    ''' <summary>
    ''' Folder and Folder2 share one value, as do FolderOpen and FolderOpen2, so either constant of
    ''' a pair selects the same bitmap.
    ''' </summary>
    Public Const VTPIC_Folder2 As String = "fdr"
    Public Const VTPIC_FolderCur As String = "fdrcur"
    Public Const VTPIC_FolderCurMinus As String = "fdrcurm"
    Public Const VTPIC_FolderCurPlus As String = "fdrcurp"
    Public Const VTPIC_FolderMinus As String = "fdrmnus"
    Public Const VTPIC_FolderOpen As String = "fdropen"
    Public Const VTPIC_FolderOpen2 As String = "fdropen"
    Public Const VTPIC_FolderPlus As String = "fdrplus"
    Public Const VTPIC_FontPrinter As String = "fonprtr"
    Public Const VTPIC_FontTrueType As String = "fontrtyp"
    Public Const VTPIC_MinusDark As String = "minusdk"
    Public Const VTPIC_MinusLight As String = "minuslt"
    Public Const VTPIC_MinusWhite As String = "minuswht"
    Public Const VTPIC_MyComputer As String = "mycomp"
    Public Const VTPIC_NetworkNeighborhood As String = "netneigh"
    Public Const VTPIC_PlusDark As String = "plusdk"
    Public Const VTPIC_PlusLight As String = "pluslt"
    Public Const VTPIC_PlusWhite As String = "pluswht"
    Public Const VTPIC_PrevDirectory As String = "prevdir"
    Public Const VTPIC_RadioOn As String = "radon2"
    Public Const VTPIC_RadioOff As String = "radoff2"
    Public Const VTPIC_CheckBoxOn As String = "ckbxon2"
    Public Const VTPIC_CheckBoxOff As String = "ckbxoff2"
    ''' <summary>
    ''' Maps issued ids to loaded objects for the whole process; entries keep their objects
    ''' referenced until one of the free methods removes them.
    ''' </summary>
    Private Shared numberToResource As IDictionary(Of Integer, Object) = New Dictionary(Of Integer, Object)
    ''' <summary>
    ''' Only ever incremented, so a freed id is not handed out again.
    ''' </summary>
    Private Shared nextId As Integer = 1
    ''' <summary>
    ''' Returned instead of an id when the object to register is Nothing; since nextId starts at 1,
    ''' no real entry ever uses this value.
    ''' </summary>
    Private Shared nullId As Integer = 0
    ''' <summary>
    ''' Releases a GDI handle; used for the HBITMAP that Bitmap.GetHbitmap creates.
    ''' </summary>
    Private Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean
    ''' <summary>
    ''' All members are Shared, and the private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Registering the same object twice yields two ids, because no search for an existing entry is
    ''' made; on a fresh registry the first two calls return 1 and 2.
    ''' </summary>
    Private Shared Function AddResource(ByVal resource As Object) As Integer
        If resource Is Nothing Then
            Return nullId
        End If
        
        Dim resourceId As Integer = nextId
        numberToResource(resourceId) = resource
        nextId += 1
        Return resourceId
    End Function
    
    ' Get a resource given the resource number.
    Public Shared Function GetResource(ByVal number As Integer) As Object
        Dim value As Object = Nothing
        
        ' TryGetValue avoids the KeyNotFoundException that Item would throw, so unknown ids,
        ' including 0, give Nothing.
        If numberToResource.TryGetValue(number, value) Then
            Return value
        End If
        
        Return Nothing
    End Function
    
    ' Get a resource number given the resource.
    Public Shared Function GetResourceNumber(ByVal resource As Object) As Integer
        ' Linear scan comparing by reference with Is, so only the exact registered instance
        ' matches; if it was registered more than once, the first entry the enumeration reaches
        ' wins.
        For Each entry As KeyValuePair(Of Integer, Object) In numberToResource
            If entry.Value Is resource Then
                Return entry.Key
            End If
        Next
        
        ' Nothing converts to 0 for an Integer result, the same value as nullId, so an
        ' unregistered object and a null one give the same answer.
        Return Nothing
    End Function
    
    ' Remove a resource.
    Private Shared Sub RemoveResource(ByVal resourceId As Integer)
        ' Only drops the registry entry; disposing the object is left to the caller.
        numberToResource.Remove(resourceId)
    End Sub
    
    ''' <summary>
    ''' Returns 0 when the named lookup gives Nothing.
    ''' </summary>
    Public Shared Function GetObjectNumber(ByVal assemblyName As String, ByVal resourceName As String) As Integer
        Return AddResource(GetObject(assemblyName, resourceName))
    End Function
    
    Public Shared Function GetObject(ByVal assemblyName As String, ByVal resourceName As String) As Object
        ' The assembly name is ignored; the result depends only on resourceName.
        Return Elmerio.TD.Common.NamedResourceManager.GetNamedResource(resourceName)
    End Function

    ''' <summary>
    ''' Returns Nothing when the resource is missing or is neither a System.Drawing.Bitmap nor a
    ''' System.Drawing.Icon.
    ''' </summary>
    Public Shared Function GetObjectAsImage(ByVal resourceName As String) As Controls.Image
        Dim icon As Object = GetObject("", resourceName)
        
        If Not icon Is Nothing Then
            ' I'm sure there is a better way to do this.
            Dim imageSource As System.Windows.Media.Imaging.BitmapSource = Nothing

            If TypeOf icon Is System.Drawing.Bitmap Then
                ' GetHbitmap creates a new GDI bitmap owned by the caller; the Finally releases it
                ' whether or not the WPF conversion succeeds.
                Dim hBitmap As IntPtr = CType(icon, System.Drawing.Bitmap).GetHbitmap()
                Try
                    imageSource = Interop.Imaging.CreateBitmapSourceFromHBitmap(hBitmap, IntPtr.Zero, Int32Rect.Empty, Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
                Finally
                    DeleteObject(hBitmap)
                End Try
            ElseIf TypeOf icon Is System.Drawing.Icon Then
                ' The icon handle stays owned by the Icon object, so no DeleteObject call follows
                ' this conversion.
                imageSource = Interop.Imaging.CreateBitmapSourceFromHIcon(CType(icon, System.Drawing.Icon).Handle, Int32Rect.Empty, Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
            End If

            If Not imageSource Is Nothing Then
                Dim image As New Controls.Image
                image.Source = imageSource
                ' The picture is scaled to fill a box 16 units high, keeping its aspect ratio and
                ' cropping any overflow.
                image.Stretch = Media.Stretch.UniformToFill
                image.Height = 16

                Return image
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the image alone, an image-and-text StackPanel, the text alone, or Nothing, depending
    ''' on whether the image loaded and whether text is non-empty; the Object return type allows
    ''' these different results.
    ''' </summary>
    Public Shared Function GetObjectAsImage(ByVal resourceName As String, ByVal text As String) As Object
        Dim image As Controls.Image = GetObjectAsImage(resourceName)

        If Not image Is Nothing Then
            If String.IsNullOrEmpty(text) Then
                Return image
            Else
                Dim textBlock As New Controls.TextBlock
                textBlock.Text = text
                ' A 2-unit left margin separates the caption from the image.
                textBlock.Margin = New Thickness(2, 0, 0, 0)
                textBlock.VerticalAlignment = VerticalAlignment.Center

                Dim stackPanel As New Controls.StackPanel
                stackPanel.Orientation = Controls.Orientation.Horizontal
                stackPanel.Children.Add(image)
                stackPanel.Children.Add(textBlock)

                Return stackPanel
            End If
        Else
            If Not String.IsNullOrEmpty(text) Then
                Return text
            Else
                Return Nothing
            End If
        End If
    End Function
    
    Public Shared Function MImgGetPixelColor(ByVal hImage As Integer, ByVal nX As Long, ByVal nY As Long) As Long
        ' Item throws KeyNotFoundException for an unknown id, before the Try in the Object
        ' overload is reached.
        Return MImgGetPixelColor(numberToResource.Item(hImage), nX, nY)
    End Function
    
    Public Shared Function MImgGetPixelColor(ByVal hImage As Object, ByVal nX As Long, ByVal nY As Long) As Long
        ' Returned unchanged when the image type is unsupported or reading fails, so callers get
        ' the same value in both cases.
        Dim retval As Long = 4294967295 '-1
        
        Try
            Dim nColor As System.Drawing.Color = New System.Drawing.Color()
            
            If TypeOf (hImage) Is System.Drawing.Bitmap Then
                ' CInt throws OverflowException for coordinates beyond Int32, and GetPixel throws
                ' for points outside the image; both land in the Catch and leave retval at its
                ' starting value.
                nColor = CType(hImage, System.Drawing.Bitmap).GetPixel(CInt(nX), CInt(nY))
                retval = SalWindows.DotNetColorToSalColor(nColor, 0)
            ElseIf TypeOf (hImage) Is System.Drawing.Icon Then
                ' ToBitmap makes a new bitmap copy, and Using disposes it once the single pixel
                ' has been read.
                Using iconBitmap As System.Drawing.Bitmap = CType(hImage, System.Drawing.Icon).ToBitmap()
                    nColor = iconBitmap.GetPixel(CInt(nX), CInt(nY))
                End Using
                retval = SalWindows.DotNetColorToSalColor(nColor, 0)
            Else
                SalSystem.SalTrace.WriteLine("SalResource", "MImgGetPixelColor", _
                                             "Image type not currently supported.", _
                                             TraceLevel.Warning)
            End If
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalResource", _
                                         "MImgGetPixelColor", _
                                         ex.Message, _
                                         TraceLevel.Error)
        End Try
        
        Return retval
    End Function
    
    Public Shared Function MImgSetTranspColor(ByVal hImage As Integer, ByVal nColor As Long) As Boolean
        ' As with MImgGetPixelColor, an unknown id throws here before any Try runs.
        Return MImgSetTranspColor(numberToResource.Item(hImage), nColor)
    End Function
    
    Public Shared Function MImgSetTranspColor(ByVal hImage As Object, ByVal nColor As Long) As Boolean
        Dim retval As Boolean = False
        
        Try
            ' Passing the same value that MImgGetPixelColor returns on failure changes nothing,
            ' yet the method still reports True.
            If nColor <> 4294967295 Then 
                Dim c As System.Drawing.Color = SalWindows.SalColorToDotNetColor(nColor, 0)
                
                If TypeOf (hImage) Is System.Drawing.Bitmap Then
                    ' MakeTransparent alters the bitmap in place, so every later user of the same
                    ' object or id sees the transparency.
                    CType(hImage, System.Drawing.Bitmap).MakeTransparent(c)
                ElseIf TypeOf (hImage) Is System.Drawing.Icon Then
                    CType(hImage, System.Drawing.Icon).ToBitmap().MakeTransparent(c)
                Else
                    SalSystem.SalTrace.WriteLine("SalResource", "MImgSetTranspColor", _
                                                 "Image type not currently supported.", _
                                                 TraceLevel.Warning)
                End If
            End If
                
            ' Also reached for unsupported types, so False means only that an exception was
            ' raised.
            retval = True
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalResource", _
                                         "MImgSetTranspColor", _
                                         ex.Message, _
                                         TraceLevel.Error)
        End Try
        
        Return retval
    End Function
    
    Public Shared Function MImgLoadFromResourceNumber(ByVal sResource As String, ByVal nType As Long, ByVal nFrame As Long) As Integer
        ' Returns 0 when the load gives Nothing.
        Return AddResource(MImgLoadFromResource(sResource, nType, nFrame))
    End Function

    Public Shared Function MImgLoadFromResource(ByVal sResource As String, ByVal nType As Long, ByVal nFrame As Long) As Object
        ' nType and nFrame are not used. Flags 2048 with neither bit 1 nor bit 2 set make
        ' VisPicLoad look up sResource by name; for example MImgLoadFromResource("x", 0, 0) ends
        ' in GetObject(String.Empty, "x").
        Return VisPicLoad(2048, String.Empty, sResource)
    End Function

    Public Shared Function VisPicLoadNumber(ByVal formatFlags As Long, _
                                            ByVal strPictureFileNameToLoad As String, _
                                            ByVal strResourceNameToLoad As String) As Integer
        Return AddResource(VisPicLoad(formatFlags, strPictureFileNameToLoad, strResourceNameToLoad))
    End Function

    Public Shared Function VisPicLoad(ByVal formatFlags As Long, _
                                      ByVal strPictureFileNameToLoad As String, _
                                      ByVal strResourceNameToLoad As String) As Object
        ' Tested before 2048, so when both bits are set the file path wins; the extension picks
        ' the loader, and the file is opened only in the second Try.
        If (formatFlags And 1024) = 1024 Then
            Dim ext As String

            Try
                ' FileInfo only parses the path; null, empty or malformed paths reach the general
                ' handler, and a missing file fails later when the Bitmap or Icon is opened.
                ext = (New System.IO.FileInfo(strPictureFileNameToLoad)).Extension
            Catch ex As System.IO.FileNotFoundException
                SalSystem.SalTrace.WriteLine("SalResource", "VisPicLoad", "File not found: " & strPictureFileNameToLoad, TraceLevel.Warning)
                Return Nothing
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalResource", "VisPicLoad", "Exception Occurred: " & ex.Message, TraceLevel.Error)
                Return Nothing
            End Try

            Try
                ' ToUpper makes the match case-insensitive; for example "logo.Png" gives ".PNG"
                ' and loads as a Bitmap.
                Select Case ext.ToUpper
                    Case ".BMP", ".GIF", ".JPG", ".DIB", ".TIF", ".PNG", ".WMF"
                        Return New System.Drawing.Bitmap(strPictureFileNameToLoad)
                    Case ".ICO"
                        ' The icon is converted with ToBitmap and then disposed, so a successful
                        ' file load always hands back a Bitmap.
                        Using ico As New System.Drawing.Icon(strPictureFileNameToLoad)
                            Return ico.ToBitmap()
                        End Using
                    Case Else
                        SalSystem.SalTrace.WriteLine("SalResource", "VisPicLoad", "Unsupported file extension.", TraceLevel.Warning)
                        Return Nothing
                End Select
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalResource", "VisPicLoad", "Exception occured: " & ex.Message, TraceLevel.Warning)
                Return Nothing
            End Try
        ElseIf (formatFlags And 2048) = 2048 Then
            ' With bit 1 or bit 2 set, the file-name argument serves as the resource name instead
            ' of strResourceNameToLoad.
            If (formatFlags And 1) = 1 OrElse _
               (formatFlags And 2) = 2 Then
                Return GetObject(String.Empty, strPictureFileNameToLoad)
            Else
                Return GetObject(String.Empty, strResourceNameToLoad)
            End If
        Else
            ' Module path: first tries the built-in vti bitmaps, then resources inside the module
            ' file itself.
            If (formatFlags And 512) = 512 Then
                Dim phImage As System.Drawing.Bitmap = Nothing
                Dim phIcon As System.Drawing.Icon = Nothing

                ' Matches names such as "vti51.dll": the 3-character prefix and 4-character suffix
                ' are stripped (length 9 minus 7 leaves "51") and the rest must be numeric.
                ' StartsWith and EndsWith short-circuit first and imply a length of at least 7, so
                ' Substring stays in range.
                If (formatFlags And 1) = 1 AndAlso _
                   strPictureFileNameToLoad.ToLower.StartsWith("vti") AndAlso _
                   strPictureFileNameToLoad.ToLower.EndsWith(".dll") AndAlso _
                   IsNumeric(strPictureFileNameToLoad.Substring(3, Len(strPictureFileNameToLoad) - 7)) Then
                    Dim VTPIC_FileName As String = GetVTPIC_FileName(strResourceNameToLoad)

                    If VTPIC_FileName <> String.Empty Then
                        ' Reads a bitmap embedded in the assembly that defines RootNamespaceType,
                        ' scoped to that type's namespace; keys GetVTPIC_FileName does not know
                        ' fall through to loading from the module.
                        Dim bmpSrc As New System.Drawing.Bitmap(GetType(RootNamespaceType), VTPIC_FileName)
                        Return bmpSrc
                    End If
                End If

                ' Loaded as a data file; the Finally below frees it after the resource has been
                ' read or the read has failed.
                Dim instance As System.IntPtr = DLLPrep.LoadLibraryEx(strPictureFileNameToLoad, System.IntPtr.Zero, DLLPrep.LOAD_LIBRARY_AS_DATAFILE)

                ' If instance is zero, it failed.
                If instance.ToInt64 > 0 Then
                    Try
                        ' Bit 1 selects reading a bitmap resource named strResourceNameToLoad from
                        ' the module.
                        If (formatFlags And 1) = 1 Then
                            phImage = System.Drawing.Bitmap.FromResource(instance, strResourceNameToLoad)
                            Return phImage
                        Else
                            Return phIcon
                        End If
                    Catch ex As Exception
                        phImage = Nothing
                        phIcon = Nothing

                        SalSystem.SalTrace.WriteLine("SalResource", "VisPicLoad", "Exception occured: " & ex.Message, TraceLevel.Warning)
                        Return Nothing
                    Finally
                        DLLPrep.FreeLibrary(instance)
                    End Try
                Else
                    DLLPrep.FreeLibrary(instance)
                End If
            End If

            ' Reached when bit 512 is clear or the module handle was not positive. The retry adds
            ' 1024, whose branch always returns, so the recursion is at most one level deep.
            If System.IO.File.Exists(strPictureFileNameToLoad) AndAlso ((formatFlags And 1024) = 0) Then
                ' File exists, but PicFormat_File option was not explicitly set. Try anyway.
                Return VisPicLoad(formatFlags Or 1024, strPictureFileNameToLoad, strResourceNameToLoad)
            ElseIf (formatFlags And 256) = 256 Then
                SalSystem.SalTrace.WriteLine("SalResource", "VisPicLoad", "PIC_LoadSWinStr with PIC_FormatBitmap or PICFormatIcon not currently implemented.", TraceLevel.Warning)
                Return Nothing
            End If
        End If

        ' Also reached when bit 256 is clear and the path is not an existing file, for example
        ' flags 0 with a missing file.
        SalSystem.SalTrace.WriteLine("SalResource", "VisPicLoad", "Unknown flag or combination of flags not supported.", TraceLevel.Warning)
        Return Nothing
    End Function

    ''' <summary>
    ''' Values that match no VTPIC_ key give an empty string, which VisPicLoad takes as "no built-in
    ''' bitmap".
    ''' </summary>
    Private Shared Function GetVTPIC_FileName(ByVal VTPIC_constant As String) As String
        Select Case VTPIC_constant
            Case VTPIC_BookClosed : Return "vti51_BKCLOSED.bmp"
            Case VTPIC_BookOpen : Return "vti51_BKOPEN.bmp"
            Case VTPIC_BookShelf2 : Return "vti51_BKSHELF2.bmp"
            Case VTPIC_BookShelf3 : Return "vti51_BKSHELF3.bmp"
            Case VTPIC_CheckBlack : Return "vti51_CHKBLK.bmp"
            Case VTPIC_CheckWhite : Return "vti51_CHKWHT.bmp"
            Case VTPIC_Desktop : Return "vti51_DESKTOP.bmp"
            Case VTPIC_DiamondBlackClosed : Return "vti51_DIABLKC.bmp"
            Case VTPIC_DiamondBlackOpen : Return "vti51_DIABLKO.bmp"
            Case VTPIC_DiamondWhiteClosed : Return "vti51_DIAWHTC.bmp"
            Case VTPIC_DiamondWhiteOpen : Return "vti51_DIAWHTO.bmp"
            Case VTPIC_DriveCDROM : Return "vti51_DRVCD2.bmp"
            Case VTPIC_DriveCDROM2 : Return "vti51_DRVCD3.bmp"
            Case VTPIC_DriveFloppy : Return "vti51_DRVFLOP2.bmp"
            Case VTPIC_DriveFixed : Return "vti51_DRVHARD2.bmp"
            Case VTPIC_DriveNetwork : Return "vti51_DRVNET2.bmp"
            Case VTPIC_DriveNetworkX : Return "vti51_DRVNETX.bmp"
            Case VTPIC_DriveRAM : Return "vti51_DRVRAM2.bmp"
            Case VTPIC_Empty : Return "vti51_EMPTY.bmp"
            Case VTPIC_FileAllOther : Return "vti51_FILEALL.bmp"
            Case VTPIC_FileDocuments : Return "vti51_FILEDOC.bmp"
            Case VTPIC_FilePrograms : Return "vti51_FILEPROG.bmp"
            Case VTPIC_FileSystem : Return "vti51_FILESYS.bmp"
            Case VTPIC_Folder : Return "vti51_FDR.bmp"
            Case VTPIC_Folder2 : Return "vti51_FDR.bmp" ' redundant
            Case VTPIC_FolderCur : Return "vti51_FDRCUR.bmp"
            Case VTPIC_FolderCurMinus : Return "vti51_FDRCURM.bmp"
            Case VTPIC_FolderCurPlus : Return "vti51_FDRCURP.bmp"
            Case VTPIC_FolderMinus : Return "vti51_FDRMNUS.bmp"
            Case VTPIC_FolderOpen : Return "vti51_FDROPEN.bmp"
            Case VTPIC_FolderOpen2 : Return "vti51_FDROPEN.bmp" ' redundant
            Case VTPIC_FolderPlus : Return "vti51_FDRPLUS.bmp"
            Case VTPIC_FontPrinter : Return "vti51_FONPRTR.bmp"
            Case VTPIC_FontTrueType : Return "vti51_FONTRTYP.bmp"
            Case VTPIC_MinusDark : Return "vti51_MINUSDK.bmp"
            Case VTPIC_MinusLight : Return "vti51_MINUSLT.bmp"
            Case VTPIC_MinusWhite : Return "vti51_MINUSWHT.bmp"
            Case VTPIC_MyComputer : Return "vti51_MYCOMP.bmp"
            Case VTPIC_NetworkNeighborhood : Return "vti51_NETNEIGH.bmp"
            Case VTPIC_PlusDark : Return "vti51_PLUSDK.bmp"
            Case VTPIC_PlusLight : Return "vti51_PLUSLT.bmp"
            Case VTPIC_PlusWhite : Return "vti51_PLUSWHT.bmp"
            Case VTPIC_PrevDirectory : Return "vti51_PREVDIR.bmp"
            Case VTPIC_RadioOn : Return "vti51_RADON2.bmp"
            Case VTPIC_RadioOff : Return "vti51_RADOFF2.bmp"
            Case VTPIC_CheckBoxOn : Return "vti51_CKBXON2.bmp"
            Case VTPIC_CheckBoxOff : Return "vti51_CKBXOFF2.bmp"
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Unregisters the id before delegating to the Object overload; the caller's variable keeps the
    ''' old id, which no longer resolves. Unknown ids return -1 instead of the -87 the Object
    ''' overload uses.
    ''' </summary>
    Public Shared Function VisPicFree(ByRef pic As Integer) As Long
        If numberToResource.ContainsKey(pic) Then
            Dim pic0 As Object = numberToResource.Item(pic)
            RemoveResource(pic)
            Return VisPicFree(pic0)
        End If

        Return -1
    End Function

    Public Shared Function VisPicFree(ByRef pic As Object) As Long
        If Not pic Is Nothing Then
            Try
                ' Late-bound call, so any object with a Dispose method is accepted; if it throws,
                ' -87 is returned and pic keeps its reference.
                pic.dispose()
                ' Clears the caller's reference, since pic is ByRef.
                pic = Nothing
                Return 0
            Catch ex As Exception
                SalSystem.SalTrace.WriteLine("SalResource", "VisPicFree", "Exception occured.", TraceLevel.Warning)
                Return -87
            End Try
        Else
            Return -87
        End If
    End Function

    Public Shared Function VisFontLoadNumber(ByVal strFontName As String, _
                                             ByVal lngFontSize As Long, _
                                             ByVal lngFontEnhancements As Long) As Integer
        ' Returns 0 when the font could not be created, because VisFontLoad then gives Nothing.
        Return AddResource(VisFontLoad(strFontName, lngFontSize, lngFontEnhancements))
    End Function

    Public Shared Function VisFontLoad(ByVal strFontName As String, _
                                       ByVal lngFontSize As Long, _
                                       ByVal lngFontEnhancements As Long) As Object

        Dim retfont As System.Drawing.Font

        ' The size is read as points, the unit this Font constructor uses.
        Dim font_size As Single = CSng(lngFontSize)
        Dim font_style As System.Drawing.FontStyle

        ' Enhancement bits combine: 10 is 8 + 2, giving Bold Or Italic, and 0 leaves the default
        ' Regular style; other bits are ignored.
        If (lngFontEnhancements And 8) <> 0 Then font_style = font_style Or System.Drawing.FontStyle.Bold
        If (lngFontEnhancements And 2) <> 0 Then font_style = font_style Or System.Drawing.FontStyle.Italic
        If (lngFontEnhancements And 16) <> 0 Then font_style = font_style Or System.Drawing.FontStyle.Strikeout
        If (lngFontEnhancements And 4) <> 0 Then font_style = font_style Or System.Drawing.FontStyle.Underline

        Try
            ' Sizes of zero or below raise ArgumentException, which is traced and turned into
            ' Nothing.
            retfont = New System.Drawing.Font(strFontName, font_size, font_style)
            Return retfont
        Catch ex As ArgumentException
            SalSystem.SalTrace.WriteLine("SalResource", "VisFontLoad", "Exception occured.", TraceLevel.Warning)
            Return Nothing
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("SalResource", "VisFontLoad", "Exception occured.", TraceLevel.Warning)
            Return Nothing
        End Try
    End Function

    Public Shared Function VisFontFree(ByRef font As Integer) As Boolean
        ' The id is not checked first, so an unknown id throws KeyNotFoundException instead of
        ' returning a code as VisPicFree does.
        Dim font0 As Object = numberToResource.Item(font)
        RemoveResource(font)
        Return VisFontFree(font0)
    End Function
    
    Public Shared Function VisFontFree(ByRef font As Object) As Boolean
        ' Late-bound Dispose; the caller's reference is not cleared, and True comes back whenever
        ' Dispose does not throw.
        font.dispose()
        Return True
    End Function
End Class
End Namespace
