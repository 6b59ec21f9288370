' Describes the configuration tree that ContextManager reads: one ContextManager element holding a
' server and a client implementation, each naming a type and the assembly file that contains it.
' getContextManager picks one of the two by its server flag and passes both strings to the class
' factory.
Option Strict On
Option Explicit On

Imports System.Configuration.ConfigurationSection
Imports System.Configuration

''' <summary>
''' Shape of the section read under the key "BRIRERA.Core.Services". CustomSectionHandler fills it
''' with XmlSerializer, which maps the public read/write properties, so renaming a property changes
''' the expected XML element name.
''' </summary>
Public Class CustomConfigurationData


    ''' <summary>
    ''' With no XmlRoot or XmlElement attributes, the section element itself must be named
    ''' CustomConfigurationData, and each nested element takes its property name: ContextManager,
    ''' then ServerContextManagerObjectImplementation or ClientContextManagerObjectImplementation,
    ''' then ObjectName and AssemblyPath.
    ''' </summary>
    Private _ContextManager As ContextManagerCfg

    Public Property ContextManager() As ContextManagerCfg
        Get
            Return _ContextManager
        End Get
        Set(ByVal Value As ContextManagerCfg)
            _ContextManager = Value
        End Set
    End Property

    Public Class ContextManagerCfg

        ''' <summary>
        ''' An element left out of the XML stays Nothing, and getContextManager then throws
        ''' NullReferenceException when it reads the implementation it chose.
        ''' </summary>
        Private _ServerContextManagerObjectImplementation As ObjectImplementationCfg
        Private _ClientContextManagerObjectImplementation As ObjectImplementationCfg

        Public Property ServerContextManagerObjectImplementation() As ObjectImplementationCfg
            Get
                Return _ServerContextManagerObjectImplementation
            End Get
            Set(ByVal Value As ObjectImplementationCfg)
                _ServerContextManagerObjectImplementation = Value
            End Set
        End Property

        Public Property ClientContextManagerObjectImplementation() As ObjectImplementationCfg
            Get
                Return _ClientContextManagerObjectImplementation
            End Get
            Set(ByVal Value As ObjectImplementationCfg)
                _ClientContextManagerObjectImplementation = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' ObjectName is passed to BRIRERAClassFactory.CreateObjectByStringName. AssemblyPath goes
    ''' through Utils.ExpandRelativePath first.
    ''' </summary>
    Public Class ObjectImplementationCfg
        Private _ObjectName As String
        Private _AssemblyPath As String

        Public Property ObjectName() As String
            Set(ByVal value As String)
                _ObjectName = value
            End Set
            Get
                Return _ObjectName
            End Get
        End Property


        Public Property AssemblyPath() As String
            Set(ByVal value As String)
                _AssemblyPath = value
            End Set
            Get
                Return _AssemblyPath
            End Get
        End Property

    End Class

End Class
