' Stands in for the platform's module installer: as the platform loads a module, it registers the books the
' module's classes define and then calls what they offer the platform (procedures, subsets, helps, triggers,
' integrators). The module finds its records by code, so a second install adds nothing.
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace StandIns
    Public Module ModuleInstaller
        ''' <summary>The offers in the order they are called: a subset's buttons point at its class's procedures.</summary>
        Private ReadOnly Offers As String() = {"SetProcessDefault", "GetOrCreateDefaultSubset", "SetHelpDefault", "SetTriggers", "GetOrCreateDefaultIntegrador"}

        ''' <summary>One instance of every public class of the module that defines a book.</summary>
        Private Function BookClasses(moduleAssembly As Assembly) As List(Of Object)
            Return moduleAssembly.GetExportedTypes.Where(Function(t) t.IsClass AndAlso Not t.IsAbstract AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing AndAlso
                                                            t.GetMethod("GetBookStructure", {GetType(String)}) IsNot Nothing).OrderBy(Function(t) t.FullName).Select(AddressOf Activator.CreateInstance).ToList
        End Function

        Private Function Offer(target As Object, name As String, ParamArray args() As Object) As Object
            Dim m = target.GetType.GetMethod(name, args.Select(Function(a) a.GetType).ToArray)
            If m Is Nothing Then Return Nothing
            Try
                Return m.Invoke(target, args)
            Catch ex As TargetInvocationException When ex.InnerException IsNot Nothing
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Throw
            End Try
        End Function

        ''' <summary>Registers every book the module defines; returns how many.</summary>
        Public Function RegisterBooks(moduleAssembly As Assembly) As Integer
            Dim classes = BookClasses(moduleAssembly)
            For Each c In classes
                CLS_Book.Register(Offer(c, "GetBookStructure", moduleAssembly.GetName.Name))
            Next
            Return classes.Count
        End Function

        ''' <summary>Registers the module's books, then calls each offer on every class that has it.</summary>
        Public Sub Install(moduleAssembly As Assembly)
            RegisterBooks(moduleAssembly)
            Dim classes = BookClasses(moduleAssembly)
            For Each name In Offers
                For Each c In classes
                    Offer(c, name)
                Next
            Next
        End Sub
    End Module
End Namespace
