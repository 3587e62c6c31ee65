' Resolves assemblies the runtime cannot find by loading them from this assembly's embedded
' resources. EnsureInitialized creates a single resolver, whose constructor hooks
' OnAssemblyResolve to the current domain's AssemblyResolve event. Each request maps the short
' name to a resource name, loads those bytes once into a cache keyed by short name, and returns
' the cached assembly or Nothing.
Imports System.Reflection
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography

Namespace AssemblyLoading
Friend Class EmbeddedAssemblyResolver

    Private loadedAssemblies As Object
    Private Shared initialized As Boolean

    Public Sub New()
        Dim domain = AppDomain.CurrentDomain
        AddHandler domain.AssemblyResolve, AddressOf OnAssemblyResolve
    End Sub

    ''' <summary>
    ''' The flag is set before construction, so later calls return without hooking the handler a
    ''' second time.
    ''' </summary>
    Friend Shared Sub EnsureInitialized()
        If Not initialized Then
            initialized = True
            Dim resolver = New EmbeddedAssemblyResolver()
        End If
    End Sub

    Private Function OnAssemblyResolve(sender As Object, args As ResolveEventArgs) As System.Reflection.Assembly

        If loadedAssemblies Is Nothing Then
            loadedAssemblies = New Hashtable()
        End If

        If loadedAssemblies(GetShortName(args.Name.Trim())) Is Nothing Then
            Try
                System.Security.Cryptography.RSACryptoServiceProvider.UseMachineKeyStore = True

                Dim hasher As MD5 = New MD5CryptoServiceProvider
                Dim nameBytes As Byte() = Encoding.Unicode.GetBytes(GetShortName(args.Name.Trim()))

                ' The resource name is "d" followed by the Base64 text of the MD5 hash of the
                ' short name's UTF-16 bytes.
                Dim resourceName As String = "d" + Convert.ToBase64String(hasher.ComputeHash(nameBytes))

                Dim resourceStream As Stream = GetType(EmbeddedAssemblyResolver).Assembly.GetManifestResourceStream(resourceName)

                If Not resourceStream Is Nothing Then
                    Try
                        Dim reader As BinaryReader = New BinaryReader(resourceStream)
                        resourceStream.Position = 0
                        Dim assemblyBytes() As Byte = New Byte((resourceStream.Length) - 1) {}
                        reader.Read(assemblyBytes, 0, assemblyBytes.Length)
                        reader.Close()
                        Dim loadedAssembly As System.Reflection.Assembly = [Assembly].Load(assemblyBytes)
                        ' The cache key comes from the loaded assembly's own full name; a
                        ' duplicate key makes Add throw, and the surrounding Catch swallows it.
                        loadedAssemblies.Add(GetShortName(loadedAssembly.FullName.Trim()), loadedAssembly)
                    Catch
                    End Try
                End If
            Catch ex As Exception

            End Try
        End If
        Dim fullName As String = String.Empty
        Dim shortName As String = String.Empty

        Dim result As System.Reflection.Assembly = Nothing

        Try
            fullName = args.Name.Trim()
            shortName = GetShortName(fullName)

            If loadedAssemblies(shortName) IsNot Nothing Then
                result = loadedAssemblies(shortName)
                Return result
            End If
        Catch
        End Try

        ' Returning Nothing tells the runtime that this handler could not supply the assembly.
        Return result
    End Function

    Private Function GetShortName(ByVal name As String) As String
        Dim s As String = name.Trim()
        Dim idx = s.IndexOf(","c)
        If idx >= 0 Then
            s = s.Substring(0, idx)
        End If
        Return s
    End Function


End Class
End Namespace
