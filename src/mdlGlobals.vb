' Shared helpers for the rest of the program: filesystem wrappers that list, copy, move, delete
' and read files, creation of year, month and day folders, a seconds count from the ZERO_DATE
' epoch, and conversion between that count, Date values and yyyyMMdd@HHmmssfff timestamps used as
' file-name prefixes. Most functions return True or False and hand their real result back through
' a ByRef argument. On failure they put a message with the caller's strCalledFrom text in front of
' the shared strError. Most filesystem wrappers retry an exception up to ERROR_RETRY_COUNT
' attempts. The path, rename and sort helpers are built on IsTimestamp, ConvertDateToSeconds and
' ConvertSecondsToDate.
Option Explicit On

Module mdlGlobals
    Private Const MODULENAME As String = "mdlGlobals"

    ''' <summary>
    ''' Epoch for every seconds count here: ConvertDateToSeconds walks forward from it and
    ''' ConvertSecondsToDate adds onto it, so changing it shifts every stored seconds value and
    ''' every file name produced by ReplaceTimestampWithSeconds.
    ''' </summary>
    Public Const ZERO_DATE As String = "1/1/2018 00:00:00.000"             ' Used to convert from computer seconds till now to regular date         1/1/2018 00:00:00.000

    ''' <summary>
    ''' Shared error text. Each failing function puts its own message, the caller name and a line
    ''' break in front of what is already here, so the newest failure reads first and a chain of
    ''' calls leaves a stack-like trail; nothing in this module clears it.
    ''' </summary>
    Public strError As String = ""

    ''' <summary>
    ''' Working directory captured once, when the module is first initialized, with a trailing
    ''' backslash so file names can be appended directly; later changes of the working directory do
    ''' not affect it.
    ''' </summary>
    Public strCurrentDirectory As String = IO.Directory.GetCurrentDirectory & "\"

    ''' <summary>
    ''' A number of attempts, not of extra retries: the retry loops give up when the failure counter
    ''' reaches this value, so 3 means three tries in a row with no pause between them.
    ''' </summary>
    Public Const ERROR_RETRY_COUNT As Int32 = 3

    ''' <summary>
    ''' Substitution alphabets for EncryptString and DecryptString: a character found at index i of
    ''' one string is replaced by the character at index i of the other. Both strings need the same
    ''' length and must hold the same characters once each, or decrypting will not restore the
    ''' original text.
    ''' </summary>
    Private Const DecryptKey As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"               ' Translate next key to numbers and letters
    Private Const EncryptKey As String = "8ZqdYm7lXrWVa6wUTphtnS5RgkQzPc4ONsM3bvoLfyKJ2IHG1FxED0ueiCBjA9"
    ''' <summary>
    ''' Name of the in-use marker file created in strCurrentDirectory; it joins the application
    ''' title, machine name and user name, so each machine and user combination gets its own file.
    ''' </summary>
    Public strIDENTIFIER As String = "IN USE- " & My.Application.Info.Title & " by " & Environment.MachineName & " (" & Environment.UserName & ").txt"
    ''' <summary>
    ''' Color names offered to the rest of the program; upper-casing each one gives a label handled
    ''' by ConvertTextToColor, where "Blue" is resolved to DodgerBlue.
    ''' </summary>
    Public AvailableColors() As Object = {"Black", "DarkSlateGray", "Gray", "LightSlateGray", "SlateGray", "SlateBlue", "SteelBlue", "DarkSlateBlue", "MidnightBlue", "RoyalBlue", "LightSteelBlue", "DodgerBlue", "CornflowerBlue", "SkyBlue", "LightSkyBlue", "PowderBlue", "LightBlue", "LightCyan", "AliceBlue", "Azure", "AquaMarine", "Aqua", "Cyan", "MediumTurquoise", "Turquoise", "LightSeaGreen", "MediumAquamarine", "Teal", "SeaGreen", "MediumSeaGreen", "MediumSpringGreen", "ForestGreen", "SpringGreen", "LimeGreen", "DarkSeaGreen", "Green", "LawnGreen", "Chartreuse", "GreenYellow", "Goldenrod", "Yellow", "Beige", "AntiqueWhite", "BlanchedAlmond", "BurlyWood", "SandyBrown", "Khaki", "DarkGoldenRod", "Moccasin", "Chocolate", "DarkOrange", "Coral", "LightSalmon", "DarkSalmon", "LightCoral", "Red", "Sienna", "FireBrick", "Maroon", "RosyBrown", "MistyRose", "Pink", "LightPink", "HotPink", "DeepPink", "Magenta", "PaleVioletRed", "MediumVioletRed", "Plum", "Indigo", "DarkViolet", "Violet", "Purple", "MediumPurple", "Crimson", "Thistle", "SeaShell", "White", "Blue"}
    ''' <summary>
    ''' Backgrounds that get white text in ForegroundColor. The leading and trailing spaces are
    ''' needed: once the commas become spaces every name, including the first and last, is
    ''' surrounded by spaces, which is what lets the lookup match whole names only.
    ''' </summary>
    Public Const WhiteForegroundColors As String = " Black, DarkSlateGray, Gray, LightSlateGray, SlateGray, SlateBlue, SteelBlue, DarkSlateBlue, MidnightBlue, RoyalBlue, LightSteelBlue, DodgerBlue, CornflowerBlue, Teal, SeaGreen, MediumSeaGreen, ForestGreen, Green, DarkGoldenRod, Chocolate, DarkOrange, Coral, LightSalmon, DarkSalmon, LightCoral, Red, Sienna, FireBrick, Maroon, RosyBrown, HotPink, DeepPink, Magenta, PaleVioletRed, MediumVioletRed, Plum, Indigo, DarkViolet, Violet, Purple, MediumPurple, Crimson, SeaShell, White, Blue "

    ''' <summary>
    ''' Collects the main-window caption of every running process that has one, as a single string
    ''' with a tab after each caption, such as "Editor&lt;tab&gt;Browser&lt;tab&gt;". Processes
    ''' without a main window have an empty title and are skipped. Any exception while enumerating
    ''' ends the whole call, returns False and sets the output to Nothing rather than to a partial
    ''' list.
    ''' </summary>
    Public Function GetProcessWindowTitles(ByRef strCalledFrom As String, ByRef strProcessWindowTitles As String) As Boolean
        Try
            strProcessWindowTitles = ""
            Dim oProcesses As Process() = Process.GetProcesses()               ' Get a list of all processes
            Dim oProcess As Process
            For Each oProcess In oProcesses                                ' Iterate all processes and check the caption
                If oProcess.MainWindowTitle <> "" Then
                    strProcessWindowTitles &= oProcess.MainWindowTitle & vbTab
                End If
            Next                                                           ' for all processes

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.GetProcessWindowTitles called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            strProcessWindowTitles = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists the immediate subfolders of strDirectory as bare names, each followed by a tab. A
    ''' trailing backslash is added when missing so the Replace on each full path strips the parent
    ''' and its separator; a parent holding folders A and B gives "A&lt;tab&gt;B&lt;tab&gt;". The
    ''' output is reset at the start of every attempt so a retry does not repeat names.
    ''' </summary>
    Public Function GetDirectories(ByRef strCalledFrom As String, ByVal strDirectory As String, ByRef strDirectories As String) As Boolean

        Dim intRetryCount As Integer = 0
        Do
            Try
                strDirectories = ""
                Dim strWorkingDirectory As String = IIf(strDirectory.EndsWith("\"), strDirectory, strDirectory & "\")
                For Each strDir As String In System.IO.Directory.GetDirectories(strWorkingDirectory, "*")
                    strDirectories &= strDir.Replace(strWorkingDirectory, "") & vbTab
                Next

                Return True

            Catch ex As Exception
                ' An exception does not leave the loop: the counter rises and the whole Try block
                ' runs again, rebuilding the output from scratch; only the third consecutive
                ' failure records the message and returns False.
                intRetryCount += 1
                If intRetryCount = ERROR_RETRY_COUNT Then
                    strError = "mdlGlobals.GetDirectories called from " & strCalledFrom & ": " & vbCrLf &
                        ex.Message & vbCrLf & strError
                    Return False
                Else
                End If                      ' If intRetryCount = ERROR_RETRY_COUNT Then
            End Try                         ' Try/Catch
        Loop                                ' Try loop
    End Function

    ''' <summary>
    ''' Renames a folder in place through the Visual Basic file-system helper, where strNewName is
    ''' the new folder name only, not a path. Unlike most functions here it takes no caller name, so
    ''' its error message names only itself.
    ''' </summary>
    Public Function RenameDirectory(ByVal strDirectory As String, ByRef strNewName As String) As Boolean
        Dim intRetryCount As Integer = 0
        Do                                  ' Try loop
            Try
                My.Computer.FileSystem.RenameDirectory(strDirectory, strNewName)
                Return True

            Catch ex As Exception
                intRetryCount += 1
                If intRetryCount = ERROR_RETRY_COUNT Then
                    strError = "mdlGlobals.RenameDirectory: " & vbCrLf &
                        ex.Message & vbCrLf & strError
                    Return False
                Else
                End If                      ' If intRetryCount = ERROR_RETRY_COUNT Then
            End Try                         ' Try/Catch
        Loop                                ' Try loop
    End Function

    ''' <summary>
    ''' Builds the relative three-level folder path used for dated storage: year, then year and
    ''' month, then year, month and day, each ending in a backslash, as in "yyyy\yyyyMM\yyyyMMdd\".
    ''' Format pads month and day to two digits, so month 3 becomes "03" and folder names sort
    ''' correctly as text. It only returns the path and creates nothing.
    ''' </summary>
    Public Function DatePathByDate(ByRef strCalledFrom As String, ByVal dteDate As Date, ByRef strPath As String) As Boolean
        Try
            strPath = dteDate.Year.ToString & "\"
            strPath &= dteDate.Year.ToString & Format(dteDate.Month, "00") & "\"
            strPath = strPath & dteDate.Year.ToString & Format(dteDate.Month, "00") & Format(dteDate.Day, "00") & "\"

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.DatePathByDate called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Produces the same layout as DatePathByDate by cutting the first 4, 6 and 8 characters of a
    ''' "yyyyMMdd@..." timestamp, without parsing or validating it. A string shorter than 8
    ''' characters makes Substring throw, which is caught and reported as False.
    ''' </summary>
    Public Function DatePathByTimestamp(ByRef strCalledFrom As String, ByVal strDate As String, ByRef strPath As String) As Boolean
        Try
            '
            '   Define the proper path given the Timestamp
            '
            strPath = strDate.Substring(0, 4) & "\"                 ' Year
            strPath = strPath & strDate.Substring(0, 6) & "\"                 ' Year Month
            strPath = strPath & strDate.Substring(0, 8) & "\"                 ' Year Month Day

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.DatePathByTimestamp called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns a seconds count from ZERO_DATE into the dated folder path by going through
    ''' ConvertSecondsToDate, whose result is local time, and then DatePathByDate. If either step
    ''' fails it returns False and leaves that step's message in strError.
    ''' </summary>
    Public Function DatePathBySeconds(ByRef strCalledFrom As String, ByVal dblDate As Double, ByRef strPath As String) As Boolean
        Try
            '
            '   Define the proper path given the Date in seconds
            '
            Dim dteDate As Date

            If Not ConvertSecondsToDate("mdlGlobals.DatePathBySeconds", dblDate, dteDate) Then Return False
            If Not DatePathByDate("mdlGlobals.DatePathBySeconds", dteDate, strPath) Then Return False

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.DatePathBySeconds called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates the year, month and day folders under strDirectory one level at a time, skipping
    ''' levels that already exist, so a repeat call for the same day succeeds without changes.
    ''' strDirectory is joined without a separator, so it must bring its own trailing backslash. The
    ''' path built here is not returned; DatePathByDate gives the matching relative part.
    ''' </summary>
    Public Function CreateDirectoryDatePathByDate(ByRef strCalledFrom As String, ByVal strDirectory As String, ByVal dteDate As Date) As Boolean
        Dim strPath As String
        Dim intRetryCount As Integer = 0
        Do
            Try
                '
                '   Define the proper path given the Date and Create the directories
                '
                strPath = strDirectory                 ' Directory
                strPath = strPath & dteDate.Year.ToString & "\"                 ' Directory with Year
                If Not System.IO.Directory.Exists(strPath) Then
                    System.IO.Directory.CreateDirectory(strPath)                 ' Create the Year directory 
                End If
                strPath = strPath & dteDate.Year.ToString & Format(dteDate.Month, "00") & "\"                 ' Directory with Year Month
                If Not System.IO.Directory.Exists(strPath) Then
                    System.IO.Directory.CreateDirectory(strPath)                 ' Create the Year Month directory 
                End If
                strPath = strPath & dteDate.Year.ToString & Format(dteDate.Month, "00") & Format(dteDate.Day, "00") & "\"                 ' Directory with Year Month Day
                If Not System.IO.Directory.Exists(strPath) Then
                    System.IO.Directory.CreateDirectory(strPath)                 ' Create the Year Month Day directory 
                End If
                Return True

            Catch ex As Exception
                intRetryCount += 1
                If intRetryCount = ERROR_RETRY_COUNT Then
                    strError = "mdlGlobals.CreateDirectoryDatePathByDate called from " & strCalledFrom & ": " & vbCrLf &
                        ex.Message & vbCrLf & strError
                    Return False
                Else
                End If                      ' If intRetryCount = ERROR_RETRY_COUNT Then
            End Try                         ' Try/Catch
        Loop                                ' Try Loop
    End Function

    ''' <summary>
    ''' Validates and parses the timestamp, then creates its folders through
    ''' CreateDirectoryDatePathByDate. An invalid timestamp or a False from a helper returns False
    ''' at once with no retry; only exceptions are retried here, and the folder helper already
    ''' retries its own filesystem errors.
    ''' </summary>
    Public Function CreateDirectoryDatePathByTimestamp(ByRef strCalledFrom As String, ByVal strDirectory As String, ByVal strDate As String) As Boolean
        Dim dteDate As Date
        Dim intRetryCount As Integer = 0
        Do
            Try
                If IsTimestamp("mdlGlobals.CreateDirectoryDatePathByTimestamp", strDate) Then
                    If ConvertTimestampToDate("mdlGlobals.CreateDirectoryDatePathByTimestamp", strDate, dteDate) Then
                        If CreateDirectoryDatePathByDate("mdlGlobals.CreateDirectoryDatePathByTimestamp", strDirectory, dteDate) Then
                            Return True
                        End If
                    End If
                End If
                Return False

            Catch ex As Exception
                intRetryCount += 1
                If intRetryCount = ERROR_RETRY_COUNT Then
                    strError = "mdlGlobals.CreateDirectoryDatePathByTimestamp called from " & strCalledFrom & ": " & vbCrLf &
                        ex.Message & vbCrLf & strError
                    Return False
                Else
                End If                      ' If intRetryCount = ERROR_RETRY_COUNT Then
            End Try
        Loop                                ' Try loop
    End Function

    ''' <summary>
    ''' Same as the timestamp version but starting from a seconds count: ConvertSecondsToDate gives
    ''' the local date, and that date's folders are created under strDirectory.
    ''' </summary>
    Public Function CreateDirectoryDatePathBySeconds(ByRef strCalledFrom As String, ByVal strDirectory As String, ByVal dblDate As Double) As Boolean
        Try
            '
            '   Define the proper path given the Timestamp and Create the directories
            '
            Dim dteDate As Date
            If Not ConvertSecondsToDate("mdlGlobals.CreateDirectoryDatePathBySeconds", dblDate, dteDate) Then Return False
            If Not CreateDirectoryDatePathByDate("mdlGlobals.CreateDirectoryDatePathBySeconds", strDirectory, dteDate) Then Return False

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.CreateDirectoryDatePathBySeconds called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists the files directly inside strDirectory as bare names, each followed by a tab,
    ''' stripping the parent path as GetDirectories does. A folder that does not exist is not
    ''' treated as an error: Exit Do leaves the loop and the function falls through End Function,
    ''' returning False with strFiles empty and strError untouched.
    ''' </summary>
    Public Function GetFiles(ByRef strCalledFrom As String, ByVal strDirectory As String, ByRef strFiles As String) As Boolean

        Dim intRetryCount As Integer = 0
        Do                                  ' Try loop
            Try
                strFiles = ""
                If Not System.IO.Directory.Exists(strDirectory) Then
                    Exit Do
                End If
                Dim strWorkingDirectory As String = IIf(strDirectory.EndsWith("\"), strDirectory, strDirectory & "\")
                For Each strFile As String In System.IO.Directory.GetFiles(strWorkingDirectory)
                    strFile = strFile.Replace(strWorkingDirectory, "")
                    strFiles &= strFile & vbTab
                Next

                Return True

            Catch ex As Exception
                intRetryCount += 1
                If intRetryCount = ERROR_RETRY_COUNT Then
                    strError = "mdlGlobals.GetFiles called from " & strCalledFrom & ": " & vbCrLf &
                        ex.Message & vbCrLf & strError
                    ' After the last failed attempt the output becomes Nothing, unlike the
                    ' missing-folder case, where it stays an empty string.
                    strFiles = Nothing
                    Return False
                Else
                End If                      ' If intRetryCount = ERROR_RETRY_COUNT Then
            End Try                         ' Try/Catch
        Loop                                ' Try loop
    End Function

    ''' <summary>
    ''' Same as GetFiles but passes strSearch to Directory.GetFiles as the wildcard pattern, for
    ''' example "*.txt"; a missing folder again returns False with an empty list and no message.
    ''' </summary>
    Public Function GetFilesWithSearch(ByRef strCalledFrom As String, ByVal strDirectory As String, ByVal strSearch As String, ByRef strFiles As String) As Boolean

        Dim intRetryCount As Integer = 0
        Do                                  ' Try loop
            Try
                strFiles = ""
                If Not System.IO.Directory.Exists(strDirectory) Then
                    Exit Do
                End If
                Dim strWorkingDirectory As String = IIf(strDirectory.EndsWith("\"), strDirectory, strDirectory & "\")
                For Each strFile As String In System.IO.Directory.GetFiles(strWorkingDirectory, strSearch)
                    strFile = strFile.Replace(strWorkingDirectory, "")
                    strFiles &= strFile & vbTab
                Next

                Return True

            Catch ex As Exception
                intRetryCount += 1
                If intRetryCount = ERROR_RETRY_COUNT Then
                    strError = "mdlGlobals.GetFilesWithSearch called from " & strCalledFrom & ": " & vbCrLf &
                        ex.Message & vbCrLf & strError
                    strFiles = Nothing
                    Return False
                Else
                End If                      ' If intRetryCount = ERROR_RETRY_COUNT Then
            End Try                         ' Try/Catch
        Loop                                ' Try loop
    End Function

    ''' <summary>
    ''' Reads the size in bytes through FileInfo. A missing file makes Length throw, so it is
    ''' retried like any other error and ends with False and a message in strError.
    ''' </summary>
    Public Function GetFileLength(ByRef strCalledFrom As String, ByVal strFileName As String, ByRef lngFileLength As Long) As Boolean

        Dim intRetryCount As Integer = 0
        Do                                  ' Try loop
            Try
                Dim oFileInfo As New System.IO.FileInfo(strFileName)
                lngFileLength = oFileInfo.Length
                Return True

            Catch ex As Exception
                intRetryCount += 1
                If intRetryCount = ERROR_RETRY_COUNT Then
                    strError = "mdlGlobals.GetFileLength called from " & strCalledFrom & ": " & vbCrLf &
                        ex.Message & vbCrLf & strError
                    Return False
                Else
                End If                      ' If intRetryCount = ERROR_RETRY_COUNT Then
            End Try                         ' Try/Catch
        Loop                                ' Try loop
    End Function

    ''' <summary>
    ''' Returns the local last-write time. A missing file resets the output to the default Date and
    ''' returns False straight away, with no retry and no message in strError.
    ''' </summary>
    Public Function GetFileLastWriteTime(ByRef strCalledFrom As String, ByVal strFile As String, ByRef dteFileLastWriteTime As Date) As Boolean

        Dim intRetryCount As Integer = 0
        Do                                  ' Try loop
            Try
                dteFileLastWriteTime = Nothing
                If System.IO.File.Exists(strFile) Then
                    dteFileLastWriteTime = System.IO.File.GetLastWriteTime(strFile)
                    Return True
                End If
                Return False

            Catch ex As Exception
                intRetryCount += 1
                If intRetryCount = ERROR_RETRY_COUNT Then
                    strError = "mdlGlobals.GetFileLastWriteTime called from " & strCalledFrom & ": " & vbCrLf &
                        ex.Message & vbCrLf & strError
                    Return False
                Else
                End If                      ' If intRetryCount = ERROR_RETRY_COUNT Then
            End Try                         ' Try/Catch
        Loop                                ' Try loop
    End Function

    ''' <summary>
    ''' Reads a whole file as text. A missing file counts as success with empty contents, so the
    ''' return value alone does not tell it apart from an empty file; only exceptions, such as a
    ''' file held open by another process, are retried.
    ''' </summary>
    Public Function ReadFile(ByRef strCalledFrom As String, ByVal strFile As String, ByRef strFileContents As String) As Boolean

        Dim intRetryCount As Integer = 0
        Do                                  ' Try loop
            Try
                strFileContents = ""
                If System.IO.File.Exists(strFile) Then
                    strFileContents = System.IO.File.ReadAllText(strFile)
                    Return True
                Else
                    Return True                 'File does not exist, no error, just no file to Read!!
                End If

            Catch ex As Exception
                intRetryCount += 1
                If intRetryCount = ERROR_RETRY_COUNT Then
                    strError = "mdlGlobals.ReadFile called from " & strCalledFrom & ": " & vbCrLf &
                        ex.Message & vbCrLf & strError
                    strFile = Nothing
                    Return False
                Else
                End If                      ' If intRetryCount = ERROR_RETRY_COUNT Then
            End Try                         ' Try/Catch
        Loop                                ' Try loop
    End Function

    ''' <summary>
    ''' Moves a file by copy and delete rather than by rename: any existing destination is deleted,
    ''' the source is copied, and the source is removed only after the destination is seen to exist.
    ''' A missing source returns False without a message. Because it copies, the same steps work
    ''' when source and destination are on different drives.
    ''' </summary>
    Public Function MoveFile(ByRef strCalledFrom As String, ByVal strSourceFile As String, ByVal strDestinationFile As String) As Boolean
        Dim intRetryCount As Integer = 0
        Do
            Try
                If System.IO.File.Exists(strSourceFile) Then
                    If System.IO.File.Exists(strDestinationFile) Then System.IO.File.Delete(strDestinationFile)
                    System.IO.File.Copy(strSourceFile, strDestinationFile)
                    If System.IO.File.Exists(strDestinationFile) Then
                        System.IO.File.Delete(strSourceFile)
                        Return True
                    End If
                End If
                Return False

            Catch ex As Exception
                intRetryCount += 1
                If intRetryCount = ERROR_RETRY_COUNT Then
                    strError = "mdlGlobals.MoveFile called from " & strCalledFrom & ": " & vbCrLf &
                        ex.Message & vbCrLf & strError
                    Return False
                Else
                End If                      ' If intRetryCount = ERROR_RETRY_COUNT Then
            End Try                         ' Try/Catch
        Loop                                ' Try Loop
    End Function

    ''' <summary>
    ''' Copies with overwrite by deleting any existing destination first, then confirms the new file
    ''' exists before returning True. A missing source returns False with no message and no retry.
    ''' </summary>
    Public Function CopyFile(ByRef strCalledFrom As String, ByVal strSourceFile As String, ByVal strDestinationFile As String) As Boolean

        Dim intRetryCount As Integer = 0
        Do                                  ' Try loop
            Try
                If System.IO.File.Exists(strSourceFile) Then
                    If System.IO.File.Exists(strDestinationFile) Then System.IO.File.Delete(strDestinationFile)
                    System.IO.File.Copy(strSourceFile, strDestinationFile)
                    If System.IO.File.Exists(strDestinationFile) Then
                        Return True
                    End If
                End If
                Return False

            Catch ex As Exception
                intRetryCount += 1
                If intRetryCount = ERROR_RETRY_COUNT Then
                    strError = "mdlGlobals.CopyFile called from " & strCalledFrom & ": " & vbCrLf &
                        ex.Message & vbCrLf & strError
                    Return False
                Else
                End If                      ' If intRetryCount = ERROR_RETRY_COUNT Then
            End Try                         ' Try/Catch
        Loop                                ' Try loop
    End Function

    ''' <summary>
    ''' Deletes every file directly inside strDirectory; subfolders and their contents are left
    ''' alone. If a delete throws partway, the retry starts from a fresh listing, so files already
    ''' removed are not attempted again. A missing folder throws on every attempt and ends with
    ''' False.
    ''' </summary>
    Public Function DeleteAllFiles(ByRef strCalledFrom As String, ByVal strDirectory As String) As Boolean

        Dim intRetryCount As Integer = 0
        Do
            Try
                For Each FileName As String In System.IO.Directory.GetFiles(strDirectory)
                    System.IO.File.Delete(FileName)
                Next
                Return True

            Catch ex As Exception
                intRetryCount += 1
                If intRetryCount = ERROR_RETRY_COUNT Then
                    strError = "mdlGlobals.DeleteAllFiles called from " & strCalledFrom & ": " & vbCrLf &
                        ex.Message & vbCrLf & strError
                    Return False
                Else
                End If                      ' If intRetryCount = ERROR_RETRY_COUNT Then
            End Try                         ' Try/Catch
        Loop                                ' Try loop
    End Function

    ''' <summary>
    ''' Same as DeleteAllFiles, but only files matching the wildcard strSearch, such as "*.tmp", are
    ''' deleted.
    ''' </summary>
    Public Function DeleteFiles(ByRef strCalledFrom As String, ByVal strDirectory As String, ByVal strSearch As String) As Boolean

        Dim intRetryCount As Integer = 0
        Do
            Try
                For Each FileName As String In System.IO.Directory.GetFiles(strDirectory, strSearch)
                    System.IO.File.Delete(FileName)
                Next
                Return True

            Catch ex As Exception
                intRetryCount += 1
                If intRetryCount = ERROR_RETRY_COUNT Then
                    strError = "mdlGlobals.DeleteFiles called from " & strCalledFrom & ": " & vbCrLf &
                        ex.Message & vbCrLf & strError
                    Return False
                Else
                End If                      ' If intRetryCount = ERROR_RETRY_COUNT Then
            End Try                         ' Try/Catch
        Loop                                ' Try loop
    End Function

    ''' <summary>
    ''' Deletes one file; a file that is already absent also counts as success, so the call can be
    ''' repeated.
    ''' </summary>
    Public Function DeleteFile(ByRef strCalledFrom As String, ByVal strFile As String) As Boolean

        Dim intRetryCount As Integer = 0
        Do
            Try
                If System.IO.File.Exists(strFile) Then
                    System.IO.File.Delete(strFile)
                    Return True
                Else
                    Return True                 'File does not exist, nothing to delete
                End If

            Catch ex As Exception
                intRetryCount += 1
                If intRetryCount = ERROR_RETRY_COUNT Then
                    strError = "mdlGlobals.DeleteFile called from " & strCalledFrom & ": " & vbCrLf &
                        ex.Message & vbCrLf & strError
                    strFile = Nothing
                    Return False
                Else
                End If                      ' If intRetryCount = ERROR_RETRY_COUNT Then
            End Try                         ' Try/Catch
        Loop                                ' Try Loop
    End Function

    '
    '   ReplaceTimestampWithSeconds would insert the numbers of seconds since 1/1/2018
    '
    Public Function ReplaceTimestampWithSeconds(ByRef strCalledFrom As String, ByRef strFile As String) As Boolean
        ' Replaces the timestamp at the start of a file name with its seconds count, keeping
        ' brackets and the rest of the name. For "[yyyyMMdd@HHmmssfff] notes.txt" the part before
        ' the first space is extracted and unbracketed, checked by IsTimestamp and converted, and
        ' that text in the original name is replaced by a value such as "0012345678.500", giving
        ' "[0012345678.500] notes.txt". A name without a space must be the timestamp itself,
        ' bracketed or not.
        Try
            Dim dblSeconds As Double
            Dim strFileName As String = strFile

            If strFileName.Contains(" ") Then
                ' ExtractTimestampPrefix already strips brackets, so after it the bracket check
                ' below finds nothing to remove; that check matters for names without a space.
                If Not ExtractTimestampPrefix("mdlGlobals.ReplaceTimestampWithSeconds", strFileName, strFileName) Then Return False
            End If

            If strFileName.StartsWith("[") And strFileName.EndsWith("]") Then
                strFileName = strFileName.Substring(1, strFileName.Length - 2)
            End If
            If Not IsTimestamp("mdlGlobals.ReplaceTimestampWithSeconds", strFileName) Then Return False
            If Not ConvertTimestampToSeconds("mdlGlobals.ReplaceTimestampWithSeconds", strFileName, dblSeconds) Then Return False

            ' The format always gives ten integer digits and three decimals, so names made this
            ' way share a fixed-width prefix and sort in time order as plain text. A 19-character
            ' timestamp ending in "-" is replaced together with its marker, because the marker is
            ' part of the extracted text.
            strFile = strFile.Replace(strFileName, Format(dblSeconds, "0000000000.000"))

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.ReplaceTimestampWithSeconds called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reverse of ReplaceTimestampWithSeconds: a leading seconds value, bracketed or not, is turned
    ''' back into a timestamp through ConvertSecondsToTimestamp and substituted in place, leaving
    ''' brackets and the rest of the name as they were.
    ''' </summary>
    Public Function ReplaceSecondsWithTimestamp(ByRef strCalledFrom As String, ByRef strFile As String) As Boolean
        Dim strFileName As String
        Dim strTimestamp As String = ""
        Dim bolExtractTimestamp As Boolean = False

        Try
            strFileName = strFile

            ' A name with a space is reduced to the seconds before the first space. Only that part
            ' is replaced, and the rest of the name is kept.
            If strFileName.Contains(" ") Then
                strFileName = strFileName.Substring(0, strFileName.IndexOf(" "))
            End If

            If strFileName.StartsWith("[") And strFileName.EndsWith("]") Then
                strFileName = strFileName.Substring(1, strFileName.Length - 2)
            End If

            ' IsNumeric turns away names that do not start with a number before any conversion;
            ' the text is converted to Double implicitly when it is passed on below.
            If Not IsNumeric(strFileName) Then Return False

            If Not ConvertSecondsToTimestamp("mdlGlobals.ReplaceSecondsWithTimestamp", strFileName, strTimestamp) Then Return False

            ' Replace swaps every occurrence of the seconds text in the name; with a fixed-width
            ' value such as "0012345678.500" that is normally just the prefix.
            strFile = strFile.Replace(strFileName, strTimestamp)

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.ReplaceSecondsWithTimestamp called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Accepts only the layout yyyyMMdd@HHmmssfff: 8 date digits, "@" at index 8 and 9 time digits
    ''' at indexes 9 to 17, which makes 18 characters. A 19th character is allowed but not checked;
    ''' ConvertDateToTimestamp uses it for the "-" marker. The digit groups are checked only with
    ''' IsNumeric, so an out-of-range month or hour passes here and is rejected later, when CDate
    ''' parses it.
    ''' </summary>
    Public Function IsTimestamp(ByRef strCalledFrom As String, ByVal strTimestamp As String) As Boolean
        Dim strTest As String = ""

        Try
            If strTimestamp = "" Then Return False
            If Not (strTimestamp.Length = 18) And Not (strTimestamp.Length = 19) Then Return False
            If Not strTimestamp.Substring(8, 1) = "@" Then Return False
            strTest = strTimestamp.Substring(0, 8)
            If Not IsNumeric(strTest) Then Return False
            strTest = strTimestamp.Substring(9, 9)
            If Not IsNumeric(strTest) Then Return False

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.IsTimestamp called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gives dteToDate minus dteFromDate in seconds by converting both to seconds from ZERO_DATE,
    ''' so daylight-saving changes between them are counted by ConvertDateToSeconds. The result is
    ''' negative when dteToDate is the earlier date.
    ''' </summary>
    Public Function SecondsBetweenDates(ByRef strCalledFrom As String, ByVal dteFromDate As Date, ByVal dteToDate As Date, ByRef dblSeconds As Double) As Boolean
        Dim dblFromSeconds As Double
        Dim dblToSeconds As Double

        Try
            dblSeconds = 0
            If Not ConvertDateToSeconds("mdlGlobals.SecondsBetweenDates", dteFromDate, dblFromSeconds) Then Return False
            If Not ConvertDateToSeconds("mdlGlobals.SecondsBetweenDates", dteToDate, dblToSeconds) Then Return False

            ' Format rounds to milliseconds as text, and the string is converted back to Double on
            ' assignment: a difference of 1.23456 becomes "1.235" and then 1.235.
            dblSeconds = Format((dblToSeconds - dblFromSeconds), "0.000")


            Return True

        Catch ex As Exception
            strError = "mdlGlobals.SecondsBetweenDates called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            dblSeconds = 0
            Return False
        End Try
    End Function

    '
    '   Convert a regular date to seconds
    '
    Public Function ConvertDateToSeconds(ByRef strCalledFrom As String, ByVal dteDate As Date, ByRef dblSeconds As Double) As Boolean
        ' Counts seconds from ZERO_DATE to dteDate by walking a working date forward: whole years,
        ' then whole months of the target year, then whole days of the target month, then the time
        ' of day. Each month or day step that crosses a local daylight-saving change is shortened
        ' or lengthened by 3600 seconds, so the result measures elapsed time rather than clock
        ' readings. Because the walk only moves forward, a dteDate in a year before ZERO_DATE's
        ' year is never matched, and the loop runs until AddYears throws, ending in False.
        Dim dteWorkDate As Date = CDate(ZERO_DATE)    '1/1/2018 00:00:00.000

        Try
            dblSeconds = 0

            Do                                  ' Handle Years
                If dteWorkDate.Year = dteDate.Year Then Exit Do
                ' One year is 31,536,000 seconds, plus 86,400 when the year being passed is a leap
                ' year. Each step goes from the first day of one year to the first day of the
                ' next, so no daylight-saving adjustment is made here.
                dblSeconds = dblSeconds + (365 * 86400)
                If DateTime.IsLeapYear(dteWorkDate.Year) Then
                    dblSeconds = dblSeconds + 86400
                End If
                dteWorkDate = dteWorkDate.AddYears(1)
            Loop

            Do                                  ' Handle Months

                If dteWorkDate.Month = dteDate.Month Then Exit Do
                dblSeconds = dblSeconds + (DateTime.DaysInMonth(dteWorkDate.Year, dteWorkDate.Month) * 86400)

                ' Example: stepping over a month in which the clocks move forward adds that
                ' month's days times 86,400 minus 3600, and stepping over the month in which they
                ' move back adds 3600 extra.
                If (Not dteWorkDate.IsDaylightSavingTime()) And (dteWorkDate.AddMonths(1).IsDaylightSavingTime()) Then
                    dblSeconds = dblSeconds - 3600                 ' Convert Standard Time to Daylight Savings time
                End If
                If (dteWorkDate.IsDaylightSavingTime()) And (Not dteWorkDate.AddMonths(1).IsDaylightSavingTime()) Then
                    dblSeconds = dblSeconds + 3600                 ' Convert Daylight Savings time to Standard Time 
                End If

                dteWorkDate = dteWorkDate.AddMonths(1)
            Loop

            Do                                  ' Handle Days
                If dteWorkDate.Day = dteDate.Day Then Exit Do
                dblSeconds = dblSeconds + 86400

                ' Day steps use the same rule, so passing the day on which the clocks move forward
                ' adds 82,800 seconds instead of 86,400.
                If (Not dteWorkDate.IsDaylightSavingTime()) And (dteWorkDate.AddDays(1).IsDaylightSavingTime()) Then
                    dblSeconds = dblSeconds - 3600                 ' Convert Standard Time to Daylight Savings time
                End If
                If (dteWorkDate.IsDaylightSavingTime()) And (Not dteWorkDate.AddDays(1).IsDaylightSavingTime()) Then
                    dblSeconds = dblSeconds + 3600                 ' Convert Daylight Savings time to Standard Time 
                End If

                dteWorkDate = dteWorkDate.AddDays(1)
            Loop

            ' The working date now sits at midnight of the target day, and the clock time is added
            ' as plain hours, minutes and seconds.
            dblSeconds = dblSeconds + (dteDate.Hour * 3600)
            dblSeconds = dblSeconds + (dteDate.Minute * 60)
            dblSeconds = dblSeconds + (dteDate.Second)

            ' Corrects for a daylight-saving change between midnight and the target time on the
            ' same day, by comparing the status at midnight with the status at dteDate.
            If (Not dteWorkDate.IsDaylightSavingTime()) And (dteDate.IsDaylightSavingTime()) Then
                dblSeconds = dblSeconds - 3600                 ' Convert Standard Time to Daylight Savings time
            End If
            If (dteWorkDate.IsDaylightSavingTime()) And (Not dteDate.IsDaylightSavingTime()) Then
                dblSeconds = dblSeconds + 3600                 ' Convert Daylight Savings time to Standard Time 
            End If

            ' Milliseconds are added as a fraction rounded to three decimals, so 250 ms adds 0.25.
            dblSeconds = dblSeconds + System.Math.Round((dteDate.Millisecond / 1000), 3)

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.ConvertDateToSeconds called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            dblSeconds = 0
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inverse of ConvertDateToSeconds: starting at ZERO_DATE marked as UTC, it removes whole
    ''' years, months, days and hours from the count while enough seconds remain for each, then adds
    ''' the leftover minutes, seconds and milliseconds. Marking the walk as UTC means no
    ''' daylight-saving steps are applied inside it. For example, 90,061.5 seconds removes one day
    ''' and then one hour, leaving 61.5.
    ''' </summary>
    Public Function ConvertSecondsToDate(ByRef strCalledFrom As String, ByVal dblSeconds As Double, ByRef dteDate As Date) As Boolean
        Dim dblRemainingSeconds As Double = dblSeconds
        Dim dblSecondsToRemove As Double

        Try
            dteDate = DateTime.SpecifyKind(CDate(ZERO_DATE), DateTimeKind.Utc)    '1/1/2018 00:00:00.000
            Do
                ' The year length depends on the year about to be passed, so a leap year needs
                ' 31,622,400 seconds before the date moves beyond it.
                dblSecondsToRemove = IIf(DateTime.IsLeapYear(dteDate.Year), (366 * 86400), (365 * 86400))
                If dblRemainingSeconds < dblSecondsToRemove Then Exit Do
                dblRemainingSeconds = dblRemainingSeconds - dblSecondsToRemove
                dteDate = dteDate.AddYears(1)
            Loop

            Do                                  ' Handle Months
                dblSecondsToRemove = (DateTime.DaysInMonth(dteDate.Year, dteDate.Month) * 86400)
                If dblRemainingSeconds < dblSecondsToRemove Then Exit Do
                dblRemainingSeconds = dblRemainingSeconds - dblSecondsToRemove
                dteDate = dteDate.AddMonths(1)
            Loop

            Do                                  ' Handle Days
                dblSecondsToRemove = (86400)
                If dblRemainingSeconds < dblSecondsToRemove Then Exit Do
                dblRemainingSeconds = dblRemainingSeconds - dblSecondsToRemove
                dteDate = dteDate.AddDays(1)
            Loop

            Do                                  ' Handle Hours
                dblSecondsToRemove = (3600)
                If dblRemainingSeconds < dblSecondsToRemove Then Exit Do
                dblRemainingSeconds = dblRemainingSeconds - dblSecondsToRemove
                dteDate = dteDate.AddHours(1)
            Loop

            ' Int truncates the leftover and integer division by 60 gives whole minutes; Mod 60
            ' then keeps seconds and fraction, so 61.5 becomes 1 minute and 1.5 seconds.
            dteDate = dteDate.AddMinutes((Int(dblRemainingSeconds) \ 60))
            dblRemainingSeconds = dblRemainingSeconds Mod 60
            dteDate = dteDate.AddSeconds(Int(dblRemainingSeconds))
            ' The fraction becomes whole milliseconds through CInt, which rounds, so 1.5 leaves
            ' 0.5 and adds 500 ms.
            dteDate = dteDate.AddMilliseconds(CInt(((dblRemainingSeconds - Int(dblRemainingSeconds)) * 1000)))
            ' The result is counted on the clock of 1/1/2018. Moving it by that day's offset from
            ' UTC gives the UTC time, which is returned as local time.
            dteDate = dteDate.Add(CDate(ZERO_DATE).ToUniversalTime - CDate(ZERO_DATE)).ToLocalTime()
            Return True

        Catch ex As Exception
            strError = "mdlGlobals.ConvertSecondsToDate called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            dteDate = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Chains ConvertSecondsToDate and ConvertDateToTimestamp to turn a seconds count into a local
    ''' timestamp, which gains the "-" marker when ConvertDateToTimestamp finds that the local hour
    ''' repeats.
    ''' </summary>
    Public Function ConvertSecondsToTimestamp(ByRef strCalledFrom As String, ByVal dblSeconds As Double, ByRef strTimestamp As String) As Boolean
        Dim dteDate As Date

        Try
            strTimestamp = ""
            ConvertSecondsToDate("mdlGlobals.ConvertSecondsToTimestamp", dblSeconds, dteDate)
            ConvertDateToTimestamp("mdlGlobals.ConvertSecondsToTimestamp", dteDate, strTimestamp)
            Return True

        Catch ex As Exception
            strError = "mdlGlobals.ConvertSecondsToTimestamp called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            strTimestamp = ""
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the timestamp as "yyyy/MM/dd HH:mm:ss.fff" text for CDate to parse, converts that
    ''' local Date to seconds, and subtracts 3600 when the 19th character is "-". That marker, set
    ''' by ConvertDateToTimestamp, means the same clock reading also occurs an hour later, and
    ''' subtracting 3600 selects the earlier of the two.
    ''' </summary>
    Public Function ConvertTimestampToSeconds(ByRef strCalledFrom As String, ByVal strTimestamp As String, ByRef dblSeconds As Double) As Boolean
        Dim dteDate As Date

        Try
            dblSeconds = 0
            If Not IsTimestamp("mdlGlobals.ConvertTimestampToSeconds", strTimestamp) Then Return False
            dteDate = CDate(strTimestamp.Substring(0, 4) & "/" &
                                 strTimestamp.Substring(4, 2) & "/" &
                                 strTimestamp.Substring(6, 2) & " " &
                                 strTimestamp.Substring(9, 2) & ":" &
                                 strTimestamp.Substring(11, 2) & ":" &
                                 strTimestamp.Substring(13, 2) & "." &
                                 strTimestamp.Substring(15, 3))
            If Not ConvertDateToSeconds("mdlGlobals.ConvertTimestampToSeconds", dteDate, dblSeconds) Then Return False
            If strTimestamp.EndsWith("-") Then dblSeconds = dblSeconds - 3600
            Return True

        Catch ex As Exception
            strError = "mdlGlobals.ConvertTimestampToSeconds called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            dblSeconds = 0
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Parses a timestamp into a local Date. Without the "-" marker the parsed clock time is
    ''' returned as it is; with the marker the date is sent through seconds, moved back 3600 seconds
    ''' and converted again, so the result is the earlier pass through the repeated hour.
    ''' </summary>
    Public Function ConvertTimestampToDate(ByRef strCalledFrom As String, ByVal strTimestamp As String, ByRef dteDate As Date) As Boolean
        Dim dblSeconds As Double

        Try
            dteDate = Nothing
            If Not IsTimestamp("mdlGlobals.ConvertTimestampToDate", strTimestamp) Then Return False
            dteDate = CDate(strTimestamp.Substring(0, 4) & "/" &
                                 strTimestamp.Substring(4, 2) & "/" &
                                 strTimestamp.Substring(6, 2) & " " &
                                 strTimestamp.Substring(9, 2) & ":" &
                                 strTimestamp.Substring(11, 2) & ":" &
                                 strTimestamp.Substring(13, 2) & "." &
                                 strTimestamp.Substring(15, 3))
            If strTimestamp.EndsWith("-") Then
                If Not ConvertDateToSeconds("mdlGlobals.ConvertTimestampToDate", dteDate, dblSeconds) Then Return False   ' Convert the date to seconds
                dblSeconds = dblSeconds - 3600                                 ' Remove 1 hour for Daylight savings time
                ConvertSecondsToDate("mdlGlobals.ConvertTimestampToDate", dblSeconds, dteDate)
            End If

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.ConvertTimestampToDate called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            dteDate = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Formats a Date as yyyyMMdd@HHmmssfff, 18 characters, and decides whether to add the "-"
    ''' marker. Only for a date in daylight time does it convert to seconds, add 3600 and convert
    ''' back; if that moment an hour later formats to the same text, the clock is about to repeat
    ''' this hour and "-" is appended, making 19 characters. Outside that hour the two texts differ
    ''' by an hour and nothing is added.
    ''' </summary>
    Public Function ConvertDateToTimestamp(ByRef strCalledFrom As String, ByVal dteDate As Date, ByRef strTimestamp As String) As Boolean
        Dim dblSeconds As Double
        Dim dteTimestamp As Date
        Dim strStandardTimestamp As String = ""

        Try
            strTimestamp = ""
            strTimestamp = Format(dteDate, "yyyyMMdd@HHmmssfff")
            If dteDate.IsDaylightSavingTime = True Then
                ConvertDateToSeconds("mdlGlobals.ConvertDateToTimestamp", dteDate, dblSeconds)
                dblSeconds = dblSeconds + 3600                 ' Convert Daylight Savings time to Standard Time 
                ConvertSecondsToDate("mdlGlobals.ConvertDateToTimestamp", dblSeconds, dteTimestamp)
                strStandardTimestamp = Format(dteTimestamp, "yyyyMMdd@HHmmssfff")
                If strTimestamp = strStandardTimestamp Then strTimestamp &= "-"
            End If

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.ConvertDateToTimestamp called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            strTimestamp = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the timestamp before the first space of a file name, with any brackets removed, and
    ''' returns False unless IsTimestamp accepts it. A name without "@" is rejected before any
    ''' cutting. A name with "@" but no space makes IndexOf return -1, so Substring throws and the
    ''' handler returns False with a message added to strError.
    ''' </summary>
    Public Function ExtractTimestampPrefix(ByRef strCalledFrom As String, ByVal strFilename As String, ByRef strTimestampPrefix As String) As Boolean
        Dim strTest As String = ""

        Try
            strTimestampPrefix = ""
            If Not strFilename.Contains("@") Then Return False

            strTest = strFilename.Substring(0, strFilename.IndexOf(" "))                 ' Timestamp
            If strTest.StartsWith("[") Then
                ' Replace removes every bracket in the piece, not just the outer pair.
                strTest = strTest.Replace("[", "")
                strTest = strTest.Replace("]", "")
            End If
            If Not IsTimestamp("mdlGlobals.ExtractTimestampPrefix", strTest) Then Return False

            strTimestampPrefix = strTest

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.ExtractTimestampPrefix called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            strTimestampPrefix = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the part of a name after the first space when the name contains "@", such as
    ''' "notes.txt" from "[timestamp] notes.txt"; other names come back whole. With "@" but no
    ''' space, IndexOf gives -1, so the start is 0 and the length is Length - (-1) - 1, which again
    ''' yields the whole name.
    ''' </summary>
    Public Function ExtractFilenameSuffix(ByRef strCalledFrom As String, ByVal strFilename As String, ByRef strFilenameSuffix As String) As Boolean
        Try
            If strFilename.Contains("@") Then
                strFilenameSuffix = strFilename.Substring(strFilename.IndexOf(" ") + 1, strFilename.Length - strFilename.IndexOf(" ") - 1)
            Else
                strFilenameSuffix = strFilename
            End If

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.ExtractFilenameSuffix called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            strFilenameSuffix = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Mirror of ExtractTimestampPrefix for a timestamp after the last space. InStrRev is 1-based,
    ''' so its result is also the 0-based index of the character after the space: in "a [ts]" the
    ''' space is at position 2, and Substring(2) starts at the bracket. When there is no space
    ''' InStrRev gives 0 and the whole name is tested as a timestamp.
    ''' </summary>
    Public Function ExtractTimestampSuffix(ByRef strCalledFrom As String, ByVal strFilename As String, ByRef strTimestampSuffix As String) As Boolean
        Dim strTest As String = ""
        Dim intPos As Integer

        Try
            strTimestampSuffix = ""
            strTest = strFilename
            intPos = InStrRev(strTest, " ")                 ' Find the right most space
            If intPos = -1 Then
                Return False
            End If
            strTest = strTest.Substring(intPos, strTest.Length - intPos)
            If strTest.StartsWith("[") Then
                strTest = strTest.Replace("[", "")
                strTest = strTest.Replace("]", "")
            End If
            If Not IsTimestamp("mdlGlobals.ExtractTimestampSuffix", strTest) Then Return False

            strTimestampSuffix = strTest

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.ExtractTimestampSuffix called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            strTimestampSuffix = Nothing
            Return False
        End Try
    End Function

    '
    '	This function sorts a list (File names, Folders, etc)
    '	that are seperated by a TAB character
    '	It can be ascending or descending based on the arguement passed
    '
    Public Function SortFiles(ByRef strCalledFrom As String, ByVal strFilesString As String, ByVal bolDescendingOrder As Boolean, ByRef strSortFiles As String) As Boolean
        ' Sorts in three passes. When every non-empty entry starts with a timestamp, each becomes
        ' a key made of "#", its seconds in fixed 14-character form, a space and the name; the
        ' keys are sorted as strings; then the 16-character key prefix is cut off again. The fixed
        ' width makes string order match time order, and the appended name settles ties. If any
        ' entry lacks a timestamp, the original list is sorted as plain text instead.
        Dim intRowIndex As Integer
        Dim intColIndex As Integer
        Dim strFiles() As String
        Dim dblSeconds As Double
        Dim strTimestamp As String = ""
        Dim strFile As String = ""
        Dim strSwapKey As String

        Try
            strSortFiles = ""
            If strFilesString <> "" Then
                strFiles = strFilesString.Split(vbTab)
                strSwapKey = ""
                For Each strFile In strFiles
                    If strFile <> "" Then
                        If ExtractTimestampPrefix("mdlGlobals.SortFiles", strFile, strTimestamp) Then
                            ConvertTimestampToSeconds("mdlGlobals.SortFiles", strTimestamp, dblSeconds)
                            strSwapKey &= "#" & Format(dblSeconds, "0000000000.000") & " " & strFile & vbTab
                        Else
                            ' One entry without a timestamp switches the whole list to plain text
                            ' sorting and discards the keys built so far.
                            strSwapKey = strFilesString
                            Exit For
                        End If
                    End If
                Next

                strFiles = strSwapKey.Split(vbTab)
                ' Exchange sort: for each position every later element is compared, and any that
                ' belongs earlier is swapped in, so the smallest value that remains (or the
                ' largest, when descending) settles there before it is appended. The outer loop
                ' stops one short of the end, and the last element is appended after it.
                For intRowIndex = 0 To strFiles.Count - 2
                    For intColIndex = intRowIndex + 1 To strFiles.Count - 1
                        ' Empty entries left by the trailing tab compare lowest, so ascending
                        ' order puts them first; the key pass below skips them.
                        If ((Not bolDescendingOrder) And (strFiles(intColIndex) <= strFiles(intRowIndex))) Or (bolDescendingOrder And (strFiles(intColIndex) >= strFiles(intRowIndex))) Then
                            strSwapKey = strFiles(intRowIndex)
                            strFiles(intRowIndex) = strFiles(intColIndex)
                            strFiles(intColIndex) = strSwapKey
                        End If
                    Next
                    strSortFiles &= strFiles(intRowIndex) & vbTab
                Next
                ' With a single element the outer loop runs zero times, and only this line adds
                ' that element.
                strSortFiles &= strFiles(strFiles.Count - 1) & vbTab

                strFiles = strSortFiles.Split(vbTab)
                strSwapKey = ""
                For Each strFile In strFiles
                    If strFile <> "" Then
                        ' Only keyed entries start with "#"; if the first non-empty entry does
                        ' not, the list was sorted as plain text and is returned as sorted.
                        ' Substring(16) drops the "#", the 14-character seconds and the space.
                        If strFile.Substring(0, 1) = "#" Then
                            strSwapKey &= (strFile.Substring(16, strFile.Length - 16) & vbTab)
                        Else
                            strSwapKey = strSortFiles
                            Exit For
                        End If
                    End If
                Next
                strSortFiles = strSwapKey
            End If

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.SortFiles called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            strSortFiles = Nothing
            Return False
        End Try
    End Function

    '
    '   Delay a certain number of seconds
    '
    Public Sub Delay(ByRef strCalledFrom As String, ByVal intSeconds As Integer)

        ' Waits by polling the clock and calling Application.DoEvents, which keeps the window
        ' responsive but keeps the thread busy and lets other event handlers run before the wait
        ' ends, including handlers that call back into the caller. Zero or negative seconds return
        ' at once.
        Try
            Dim EndTime As Date = DateAdd(DateInterval.Second, intSeconds, Now())
            Do While Now() < EndTime
                Application.DoEvents()
            Loop

        Catch ex As Exception
            strError = "mdlGlobals.Delay called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Creates the empty marker file named by strIDENTIFIER in the startup directory if it is not
    ''' already there; an error is recorded in strError but not reported to the caller.
    ''' </summary>
    Public Sub InUseFileCreate(ByRef strCalledFrom As String)
        Try
            If Not IO.File.Exists(strCurrentDirectory & strIDENTIFIER) Then
                IO.File.WriteAllText(strCurrentDirectory & strIDENTIFIER, "")
            End If

        Catch ex As Exception
            strError = "mdlGlobals.InUseFileCreate called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Removes the marker through DeleteFile, so the removal gets its retry loop; a DeleteFile
    ''' failure stays in strError, and this routine does not act on its return value.
    ''' </summary>
    Public Sub InUseFileDelete(ByRef strCalledFrom As String)
        Try
            If System.IO.File.Exists(strCurrentDirectory & strIDENTIFIER) Then
                DeleteFile("mdlGlobals.InUseFileDelete", strCurrentDirectory & strIDENTIFIER)
            End If

        Catch ex As Exception
            strError = "mdlGlobals.InUseFileDelete called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Replaces each character by position: InStr finds it in DecryptKey, 1-based, and the
    ''' character at the same 0-based index in EncryptKey takes its place. Characters not in
    ''' DecryptKey, such as spaces and punctuation, make InStr return 0, which gives -1, so they are
    ''' copied unchanged. The output always has the same length as the input.
    ''' </summary>
    Public Function EncryptString(ByRef strCalledFrom As String, ByVal strToEncrypt As String, ByRef strEncrypted As String) As Boolean
        Dim chrEncrypt As String = ""                 ' Character used to encrypt the name
        Dim intCtr As Int32
        Dim intKeyIndex As Integer

        Try
            strEncrypted = ""
            For intCtr = 0 To strToEncrypt.Length - 1
                chrEncrypt = strToEncrypt.Substring(intCtr, 1)
                intKeyIndex = InStr(DecryptKey, chrEncrypt) - 1                 ' REPLACE CHARACTER WITH DECRYPT KEY FROM ENCRYPT KEY
                If intKeyIndex <> -1 Then
                    chrEncrypt = EncryptKey.Substring(intKeyIndex, 1)
                End If
                strEncrypted &= chrEncrypt                 ' Put this character in the encrypted name
            Next                                'For intCtr = 0 To strToEncrypt.Length - 1

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.EncryptString called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            strEncrypted = ""
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The same lookup in the opposite direction, from EncryptKey back to DecryptKey, so decrypting
    ''' the output of EncryptString restores the input as long as both keys hold the same
    ''' characters.
    ''' </summary>
    Public Function DecryptString(ByRef strCalledFrom As String, ByVal strToDecrypt As String, ByRef strDecrypted As String) As Boolean
        Dim chrDecrypt As String = ""                 ' Character used to decrypt the name
        Dim intCtr As Int32
        Dim intKeyIndex As Integer

        Try
            strDecrypted = ""
            For intCtr = 0 To strToDecrypt.Length - 1
                chrDecrypt = strToDecrypt.Substring(intCtr, 1)
                intKeyIndex = InStr(EncryptKey, chrDecrypt) - 1                 ' REPLACE CHARACTER WITH DECRYPT KEY FROM ENCRYPT KEY
                If intKeyIndex <> -1 Then
                    chrDecrypt = DecryptKey.Substring(intKeyIndex, 1)
                End If
                strDecrypted &= chrDecrypt                 ' Put this character in the decrypted name
            Next                                'For intCtr = 0 To strToDecrypt.Length - 1

            Return True

        Catch ex As Exception
            strError = "mdlGlobals.DecryptString called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
            strDecrypted = ""
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps a color name, with an optional "COLOR_" prefix and in any letter case, to a
    ''' System.Drawing color. The names match the AvailableColors list, and "BLUE" gives DodgerBlue,
    ''' not Color.Blue. An unknown name, or an exception, reaches End Function without a Return, so
    ''' the caller gets the default Color value, Color.Empty.
    ''' </summary>
    Public Function ConvertTextToColor(ByRef strCalledFrom As String, ByVal strColor As String) As Drawing.Color
        Try

            ' Replace removes every "COLOR_" in the text, not only the prefix just checked.
            If strColor.StartsWith("COLOR_") Then strColor = strColor.Replace("COLOR_", "")
            Select Case strColor.ToUpper

                Case "BLACK" : Return System.Drawing.Color.Black
                Case "DARKSLATEGRAY" : Return System.Drawing.Color.DarkSlateGray
                Case "GRAY" : Return System.Drawing.Color.Gray
                Case "LIGHTSLATEGRAY" : Return System.Drawing.Color.LightSlateGray
                Case "SLATEGRAY" : Return System.Drawing.Color.SlateGray

                Case "SLATEBLUE" : Return System.Drawing.Color.SlateBlue
                Case "STEELBLUE" : Return System.Drawing.Color.SteelBlue
                Case "DARKSLATEBLUE" : Return System.Drawing.Color.DarkSlateBlue
                Case "MIDNIGHTBLUE" : Return System.Drawing.Color.MidnightBlue
                Case "ROYALBLUE" : Return System.Drawing.Color.RoyalBlue
                Case "LIGHTSTEELBLUE" : Return System.Drawing.Color.LightSteelBlue
                Case "DODGERBLUE" : Return System.Drawing.Color.DodgerBlue
                Case "CORNFLOWERBLUE" : Return System.Drawing.Color.CornflowerBlue
                Case "SKYBLUE" : Return System.Drawing.Color.SkyBlue
                Case "LIGHTSKYBLUE" : Return System.Drawing.Color.LightSkyBlue
                Case "POWDERBLUE" : Return System.Drawing.Color.PowderBlue
                Case "LIGHTBLUE" : Return System.Drawing.Color.LightBlue
                Case "LIGHTCYAN" : Return System.Drawing.Color.LightCyan
                Case "ALICEBLUE" : Return System.Drawing.Color.AliceBlue
                Case "AZURE" : Return System.Drawing.Color.Azure
                Case "AQUAMARINE" : Return System.Drawing.Color.Aquamarine
                Case "AQUA" : Return System.Drawing.Color.Aqua
                Case "CYAN" : Return System.Drawing.Color.Cyan
                Case "MEDIUMTURQUOISE" : Return System.Drawing.Color.MediumTurquoise
                Case "TURQUOISE" : Return System.Drawing.Color.Turquoise
                Case "LIGHTSEAGREEN" : Return System.Drawing.Color.LightSeaGreen
                Case "MEDIUMAQUAMARINE" : Return System.Drawing.Color.MediumAquamarine
                Case "TEAL" : Return System.Drawing.Color.Teal
                Case "SEAGREEN" : Return System.Drawing.Color.SeaGreen
                Case "MEDIUMSEAGREEN" : Return System.Drawing.Color.MediumSeaGreen
                Case "MEDIUMSPRINGGREEN" : Return System.Drawing.Color.MediumSpringGreen
                Case "FORESTGREEN" : Return System.Drawing.Color.ForestGreen
                Case "SPRINGGREEN" : Return System.Drawing.Color.SpringGreen
                Case "LIMEGREEN" : Return System.Drawing.Color.LimeGreen
                Case "DARKSEAGREEN" : Return System.Drawing.Color.DarkSeaGreen
                Case "GREEN" : Return System.Drawing.Color.Green
                Case "LAWNGREEN" : Return System.Drawing.Color.LawnGreen
                Case "CHARTREUSE" : Return System.Drawing.Color.Chartreuse
                Case "GREENYELLOW" : Return System.Drawing.Color.GreenYellow
                Case "GOLDENROD" : Return System.Drawing.Color.Goldenrod
                Case "YELLOW" : Return System.Drawing.Color.Yellow
                Case "BEIGE" : Return System.Drawing.Color.Beige
                Case "ANTIQUEWHITE" : Return System.Drawing.Color.AntiqueWhite
                Case "BLANCHEDALMOND" : Return System.Drawing.Color.BlanchedAlmond
                Case "BURLYWOOD" : Return System.Drawing.Color.BurlyWood
                Case "SANDYBROWN" : Return System.Drawing.Color.SandyBrown
                Case "KHAKI" : Return System.Drawing.Color.Khaki
                Case "DARKGOLDENROD" : Return System.Drawing.Color.DarkGoldenrod
                Case "MOCCASIN" : Return System.Drawing.Color.Moccasin

                Case "CHOCOLATE" : Return System.Drawing.Color.Chocolate
                Case "DARKORANGE" : Return System.Drawing.Color.DarkOrange
                Case "CORAL" : Return System.Drawing.Color.Coral
                Case "LIGHTSALMON" : Return System.Drawing.Color.LightSalmon
                Case "DARKSALMON" : Return System.Drawing.Color.DarkSalmon
                Case "LIGHTCORAL" : Return System.Drawing.Color.LightCoral
                Case "RED" : Return System.Drawing.Color.Red
                Case "SIENNA" : Return System.Drawing.Color.Sienna
                Case "FIREBRICK" : Return System.Drawing.Color.Firebrick
                Case "MAROON" : Return System.Drawing.Color.Maroon
                Case "ROSYBROWN" : Return System.Drawing.Color.RosyBrown
                Case "MISTYROSE" : Return System.Drawing.Color.MistyRose
                Case "PINK" : Return System.Drawing.Color.Pink
                Case "LIGHTPINK" : Return System.Drawing.Color.LightPink
                Case "HOTPINK" : Return System.Drawing.Color.HotPink
                Case "DEEPPINK" : Return System.Drawing.Color.DeepPink
                Case "MAGENTA" : Return System.Drawing.Color.Magenta
                Case "PALEVIOLETRED" : Return System.Drawing.Color.PaleVioletRed
                Case "MEDIUMVIOLETRED" : Return System.Drawing.Color.MediumVioletRed
                Case "PLUM" : Return System.Drawing.Color.Plum
                Case "INDIGO" : Return System.Drawing.Color.Indigo
                Case "DARKVIOLET" : Return System.Drawing.Color.DarkViolet
                Case "VIOLET" : Return System.Drawing.Color.Violet
                Case "PURPLE" : Return System.Drawing.Color.Purple
                Case "MEDIUMPURPLE" : Return System.Drawing.Color.MediumPurple
                Case "CRIMSON" : Return System.Drawing.Color.Crimson
                Case "THISTLE" : Return System.Drawing.Color.Thistle
                Case "SEASHELL" : Return System.Drawing.Color.SeaShell
                Case "WHITE" : Return System.Drawing.Color.White
                Case "BLUE" : Return System.Drawing.Color.DodgerBlue

                Case Else
            End Select

        Catch ex As Exception
            strError = "mdlGlobals.ConvertTextToColor called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
        End Try
    End Function

    ''' <summary>
    ''' Chooses white text for backgrounds listed in WhiteForegroundColors and black for any other
    ''' name, including unknown ones. Quotes and a "COLOR_" prefix are removed, then the name is
    ''' wrapped in spaces and searched for in the upper-cased list with its commas turned into
    ''' spaces. As a result "Gray" does not match inside "DARKSLATEGRAY", and "Green" gives white
    ''' while "LawnGreen" gives black.
    ''' </summary>
    Public Function ForegroundColor(ByRef strCalledFrom As String, ByVal strBackgroundColor As String) As Drawing.Color
        Dim strBackColor As String = ""

        Try
            strBackColor = strBackgroundColor.Replace("""", "")
            If strBackColor.StartsWith("COLOR_") Then strBackColor = strBackColor.Replace("COLOR_", "")
            If (WhiteForegroundColors.ToUpper.Replace(",", " ").Contains(" " & strBackColor.ToUpper & " ")) Then
                Return System.Drawing.Color.White
            End If
            Return System.Drawing.Color.Black

        Catch ex As Exception
            strError = "mdlGlobals.ForegroundColor called from " & strCalledFrom & ": " & vbCrLf &
                ex.Message & vbCrLf & strError
        End Try
    End Function

End Module
