Imports System.AppDomain
Imports System.Messaging
Imports Microsoft.ApplicationBlocks.ExceptionManagement

<Assembly: CLSCompliant(True)> 

Public Class BRIRERAClassFactory

    ''' <summary>
    ''' Creates a new object based on the class name and assembly name. If an assembly file is not specified,
    ''' then we presume that the class is in a dll which has already been loaded into the current appdomain.
    ''' </summary>
    ''' <param name="sObjectName">The fully qualified object name (e.g. BRIRERA.Core.Services.BRIRERAClassFactory)</param>
    ''' <param name="sAssemblyFile">The assembly file name, either fully qualified or relative to the current working 
    ''' directory or the executing assembly directory (e.g. "../BRIRERA.Core.Services.dll" or 
    ''' "C:\BRIRERA\BRIRERA.Core.Services.dll"). If this is omitted or blank then the object is searched for in the already
    ''' loaded assemblies.</param>
    ''' <param name="AssemblyInBRIRERASystemFolder">If True, then the assembly is assumed to be in the base directory
    ''' of the current application domain.</param>
    ''' <remarks>The assembly file name is only
    ''' looked for from the CWD (current working directory) of the host application or the executing
    ''' assembly directory (i.e. the assembly that contains this code). So for example if it cannot be found
    ''' then make sure you install your class in the GAC and it will be resolvable by the .Net 
    ''' framework.</remarks>
    Public Shared Function CreateObjectByStringName(ByRef sObjectName As String, Optional ByRef sAssemblyFile As String = "", Optional ByVal AssemblyInBRIRERASystemFolder As Boolean = False) As Object

        Try
            Dim oObjectFromName As Object
            ' Type.GetType without an assembly name searches only the calling assembly and
            ' mscorlib. For other types, sObjectName must be assembly-qualified. If no type is
            ' found, CreateInstance throws on the null type.
            If sAssemblyFile = "" Then
                'this is the sort of statement javascript programmers would be proud of: All you have to do is import 
                'The type once, and from then on you can create a new type by using the type object    
                oObjectFromName = Activator.CreateInstance(System.Type.GetType(sObjectName))

            Else
                If AssemblyInBRIRERASystemFolder = False Then

                    ' CreateInstanceFrom loads the file, resolving a relative path against the
                    ' current directory, and returns an ObjectHandle. Unwrap yields the object.
                    ' The type needs a public parameterless constructor.
                    oObjectFromName = Activator.CreateInstanceFrom(sAssemblyFile, sObjectName).Unwrap


                Else
                    'Get the base folder of the current application domain...
                    Dim sCurrentAppDomainFolder As String = CurrentDomain.BaseDirectory
                    'Build the path to the BRIRERA assembly
                    Dim sBRIRERAAssemblyPath As String = sCurrentAppDomainFolder & "\" & sAssemblyFile

                    oObjectFromName = Activator.CreateInstanceFrom(sBRIRERAAssemblyPath, sObjectName).Unwrap

                End If
            End If

            If oObjectFromName Is Nothing Then
                Throw New System.Exception(String.Format("Cannot create object: sObjectName={0}, sAssemblyFile={1}, AssemblyInBRIRERASystemFolder = {2}", sObjectName, sAssemblyFile, AssemblyInBRIRERASystemFolder))
            End If

            Return oObjectFromName
        Catch e As Exception
            ' Every failure is published through the Exception Management block and then rethrown
            ' with its original stack.
            ExceptionManager.Publish(e)
            Throw
        Finally

        End Try

    End Function

End Class
