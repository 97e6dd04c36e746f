Imports System.Linq.Expressions
Imports Microsoft.EntityFrameworkCore.Query
Imports Microsoft.VisualBasic.CompilerServices

Namespace Core.Infrastructure
    ''' <summary>
    ''' Rewrites Visual Basic's string comparisons (Operators.CompareString), which EF Core cannot
    ''' translate, to String.Compare before EF's own processing.
    ''' </summary>
    Public Class VBQueryPreprocessorFactory : Inherits ExpressionVisitor : Implements IQueryTranslationPreprocessorFactory
        ''' <summary>
        ''' Kept so that each VBQueryPreprocessor made later can hand them to its relational base
        ''' constructor.
        ''' </summary>
        Private ReadOnly Dependencies As QueryTranslationPreprocessorDependencies
        Private ReadOnly RelationalDependencies As RelationalQueryTranslationPreprocessorDependencies

        Public Sub New(Dependencies As QueryTranslationPreprocessorDependencies, RelationalDependencies As RelationalQueryTranslationPreprocessorDependencies)
            Me.Dependencies = Dependencies
            Me.RelationalDependencies = RelationalDependencies
        End Sub

        ''' <summary>
        ''' EF calls this for each query it compiles, and every preprocessor uses this one factory
        ''' as its visitor; the factory holds only these two read-only fields.
        ''' </summary>
        Public Function Create(Context As QueryCompilationContext) As QueryTranslationPreprocessor Implements IQueryTranslationPreprocessorFactory.Create
            Return New VBQueryPreprocessor(Me, Context)
        End Function

        ''' <summary>
        ''' Visual Basic turns a string = or &lt;&gt; inside a lambda into
        ''' Operators.CompareString(a, b, textCompare) compared with 0. For example, c.Code = "USD"
        ''' becomes CompareString(c.Code, "USD", False) = 0 and is rewritten to
        ''' String.Compare(c.Code, "USD") = 0, which EF can translate. Any other call is walked
        ''' unchanged by the base visitor.
        ''' </summary>
        Protected Overrides Function VisitMethodCall(node As MethodCallExpression) As Expression
            If node.Method.DeclaringType IsNot GetType(Operators) OrElse node.Method.Name <> NameOf(Operators.CompareString) Then Return MyBase.VisitMethodCall(node)
            ' Both operands are visited first, so comparisons nested inside them are rewritten
            ' too. The third, text-compare argument is not carried over.
            Return Expression.Call(GetType(String).GetMethod("Compare", {GetType(String), GetType(String)}), Visit(node.Arguments(0)), Visit(node.Arguments(1)))
        End Function

        ''' <summary>
        ''' Hooks the rewrite into EF's pipeline in place of the default relational preprocessor.
        ''' </summary>
        Private Class VBQueryPreprocessor : Inherits RelationalQueryTranslationPreprocessor
            Private ReadOnly Factory As VBQueryPreprocessorFactory

            Public Sub New(Factory As VBQueryPreprocessorFactory, Context As QueryCompilationContext)
                MyBase.New(Factory.Dependencies, Factory.RelationalDependencies, Context)
                Me.Factory = Factory
            End Sub

            Public Overrides Function Process(query As Expression) As Expression
                ' The rewrite must come before MyBase.Process, because EF's own steps cannot
                ' handle CompareString and the query would fail to translate.
                Return MyBase.Process(Factory.Visit(query))
            End Function
        End Class
    End Class
End Namespace
