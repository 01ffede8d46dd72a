Imports s3pi.Interfaces

''' <summary>
''' What the program tests share: a copy of the stub registry, packages made for a test, and a
''' timer that closes the message boxes a test's path shows.
''' </summary>
Friend Module Fixtures

    Private m_RegistryReady As Boolean = False
    Private ReadOnly m_UiWork As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private m_UiThread As Threading.Thread
    Private m_CloserDepth As Integer = 0

    ''' <summary>
    ''' Runs action on the one thread that makes every control of the tests: Mono's X11 driver
    ''' must not be entered from two threads.
    ''' </summary>
    Friend Sub OnUiThread(ByVal action As Action)
        SyncLock m_UiWork
            If m_UiThread Is Nothing Then
                m_UiThread = New Threading.Thread(Sub()
                                                      For Each work As Action In m_UiWork.GetConsumingEnumerable()
                                                          work()
                                                      Next
                                                  End Sub)
                m_UiThread.IsBackground = True
                m_UiThread.SetApartmentState(Threading.ApartmentState.STA)
                m_UiThread.Start()
            End If
        End SyncLock
        Dim failure As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
        Using done As New Threading.ManualResetEventSlim()
            m_UiWork.Add(Sub()
                             Try
                                 ClosingMessageBoxes(action, 2000)
                             Catch ex As Exception
                                 failure = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                             Finally
                                 done.Set()
                             End Try
                         End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ''' <summary>The games' registry: a copy of stubs/registry, so the tracked files stay as they are.</summary>
    Friend Sub UseStubRegistry()
        If m_RegistryReady Then Return
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not Directory.Exists(Path.Combine(dir.FullName, "stubs", "registry"))
            dir = dir.Parent
        End While
        Dim source As String = Path.Combine(dir.FullName, "stubs", "registry")
        Dim target As String = Path.Combine(Path.GetTempPath(), "registry-" & Guid.NewGuid().ToString("N"))
        For Each file As String In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            Dim copy As String = target & file.Substring(source.Length)
            Directory.CreateDirectory(Path.GetDirectoryName(copy))
            System.IO.File.Copy(file, copy)
        Next
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", target)
        m_RegistryReady = True
    End Sub

    Friend Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "pkgs-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>A package holding one entry of each type, every entry flagged 0x80 beforehand.</summary>
    Friend Function MakePackage(ByVal file As String, ByVal ParamArray types() As UInteger) As String
        Dim pkg As IPackage = s3pi.Package.Package.NewPackage(0)
        For i As Integer = 0 To types.Length - 1
            Dim rie As IResourceIndexEntry = pkg.AddResource(New AResource.TGIBlock(0, Nothing, types(i), 0, CULng(i + 1)), New MemoryStream(New Byte() {1, 2, 3}), False)
            rie.EpFlags = CType(&H80, EPFlags)
        Next
        pkg.SaveAs(file)
        Return file
    End Function

    ''' <summary>The EP flags byte of each entry of a package on disk, by resource type.</summary>
    Friend Function FlagsOf(ByVal file As String) As Dictionary(Of UInteger, Byte)
        Dim flags As New Dictionary(Of UInteger, Byte)
        For Each rie As IResourceIndexEntry In s3pi.Package.Package.OpenPackage(0, file).GetResourceList
            flags(rie.ResourceType) = CByte(rie.EpFlags)
        Next
        Return flags
    End Function

    ''' <summary>
    ''' Runs action, closing each message box it shows; returns their captions. Every test on the
    ''' UI thread runs under a slower one, so a box no test expects cannot hang the run.
    ''' </summary>
    Friend Function ClosingMessageBoxes(ByVal action As Action, Optional ByVal interval As Integer = 100) As List(Of String)
        Dim captions As New List(Of String)
        m_CloserDepth += 1
        Dim depth As Integer = m_CloserDepth
        Dim closer As New Timer()
        closer.Interval = interval
        AddHandler closer.Tick, Sub()
                                    If depth <> m_CloserDepth Then Return
                                    For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        If open.GetType().Name = "MessageBoxForm" Then
                                            captions.Add(open.Text)
                                            open.Close()
                                        End If
                                    Next
                                End Sub
        closer.Start()
        Try
            action()
        Finally
            closer.Stop()
            m_CloserDepth -= 1
        End Try
        Return captions
    End Function

End Module
