/*
 * Builds Roslyn syntax for the internal partial half of wrapped types and for property accessors
 * that forward to an implementation object. CreateInternalPartialType produces a partial class or
 * struct implementing the interface from GetIWidgetInternalObjectType, with a create method that
 * hands out the external object. CreatePropertyAccessors gets the member to read and write from
 * CreateMemberAccessExpression. It builds conversion expressions through
 * GetPropertyAccessorExpressions or delegate-wrapper Get/Set calls, then has
 * InitializePropertyAccessors attach them as bodies. Extra members reach the caller through the
 * ref additionalMembers list, and DelegatesNeedingWrappers collects delegate types across calls.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Text;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Infragistics.ApiGenerator
{
    internal partial class TypeBuilder : TypeBuilderBase
    {
        /// <summary>
        /// Returns a partial class for classes, a partial struct for structs, and null for every
        /// other type kind. A root class gets the interface, an internal cache field, a create
        /// method and the interface implementation; a derived class gets at most an override of the
        /// create method.
        /// </summary>
        internal TypeDeclarationSyntax CreateInternalPartialType(INamedTypeSymbol symbol)
        {
            // Only logged as a warning; generation still goes on and emits the direct reference to
            // the public type.
            if (Generator.AreInternalClassesInSeparateAssembly)
            {
                Generator.LogWarning(symbol,
                    "The internal types are indicated as being in a separate assembly but " +
                    "the IWidgetInternalObject impl is using a concrete reference to the public type.");
            }
            if (symbol.TypeKind == TypeKind.Class)
            {
                ClassDeclarationSyntax classDecl = SyntaxFactory.ClassDeclaration(symbol.Name)
                    .WithModifiers(GeneratorUtilities.PartialTokenList);
                // Only parameter names are copied, so the partial declaration carries no
                // constraints of its own.
                if (symbol.TypeParameters.Length > 0)
                {
                    classDecl = classDecl.WithTypeParameterList(
                        GeneratorUtilities.ToTypeParameterList(symbol.TypeParameters.Select(p => p.Name).ToArray()));
                }
                // A class counts as a root when the generator has no base type info for it,
                // whatever its actual BaseType is.
                bool isRoot = Generator.GetBaseTypeInfo(symbol) == null;
                var symbolNameSyntax = this.Generator.QualifiedRenameVisitor.Visit(symbol);
                // Suppressed types still get a create method, but its body just throws (see
                // below).
                bool isSuppressed = Generator.SuppressedTypes.Contains(symbol);
                MethodDeclarationSyntax methodDecl = null;
                if (isRoot)
                {
                    Generator.LogMessage(symbol, string.Format("Symbol '{0}' is treated as a root. BaseType: {1}, BaseType Assembly: {2}, Base Symbol Type: {3}", symbol.Name, symbol.BaseType, symbol.BaseType != null ? symbol.BaseType.ContainingAssembly : null, symbol.BaseType != null ? symbol.BaseType.TypeKind.ToString() : null));
                    if (isSuppressed)
                    {
                        Generator.LogError(symbol, "This appears to be an issue in the api generator. We should not be creating an internal partial type for a root suppressed type.");
                    }
                    classDecl = classDecl.AddBaseListTypes(SyntaxFactory.SimpleBaseType(GetIWidgetInternalObjectType(false)));
                    classDecl = classDecl.AddMembers(
                        GeneratorUtilities.CreateSingleVariableField(symbolNameSyntax, ExternalObjectPropertyName).WithModifiers(GeneratorUtilities.InternalTokenList));
                    // Abstract roots get internal abstract; sealed roots get plain internal, since
                    // nothing can override them; other roots get internal virtual so derived
                    // partials can override it.
                    var methodModifiers = symbol.IsAbstract ?
                        GeneratorUtilities.InternalTokenList.Add(SyntaxFactory.Token(SyntaxKind.AbstractKeyword)) : (symbol.IsSealed ?
                            GeneratorUtilities.InternalTokenList : GeneratorUtilities.InternalVirtualTokenList);
                    methodDecl = SyntaxFactory.MethodDeclaration(symbolNameSyntax, CreateExternalObjectMethodName)
                        .WithModifiers(methodModifiers);
                }
                else
                {
                    // Walks up from the direct base while the next ancestor still has type info,
                    // stopping at the last ancestor whose own base has none. Example: C : B : A,
                    // where A's base has no type info, gives B first; B's base A has info, so it
                    // moves to A; A's base fails the test, so the override returns the renamed A.
                    // The override's return type then matches the method declared on that
                    // ancestor.
                    var baseType = symbol;
                    do
                    {
                        baseType = baseType.BaseType;

                    } while (baseType.BaseType != null && Generator.GetTypeInfo(baseType.BaseType, true) != null);
                    if (symbol.IsAbstract && symbol.BaseType.IsAbstract && !isSuppressed)
                    {
                        // it isn't being internalized and we are not overriding it
                        methodDecl = null;
                    }
                    else
                    {
                        // Abstract, non-suppressed types re-declare the method as abstract
                        // override. A suppressed abstract type gets a plain override, because it
                        // receives the throwing body below and an abstract member cannot have a
                        // body.
                        var methodModifiers = symbol.IsAbstract && !isSuppressed ?
                            GeneratorUtilities.InternalTokenList.Add(SyntaxFactory.Token(SyntaxKind.AbstractKeyword)).Add(SyntaxFactory.Token(SyntaxKind.OverrideKeyword)) : GeneratorUtilities.InternalOverrideTokenList;
                        methodDecl = SyntaxFactory.MethodDeclaration(Generator.QualifiedRenameVisitor.Visit(baseType),
                            CreateExternalObjectMethodName)
                            .WithModifiers(methodModifiers);
                    }
                }

                // Body choice: suppressed types throw a new InvalidOperationException, concrete
                // types get the generated creation body, and abstract types end with a semicolon.
                if (methodDecl != null)
                {
                    if (isSuppressed)
                    {
                        methodDecl = methodDecl.WithBody(SyntaxFactory.Block(
                            SyntaxFactory.ThrowStatement(
                                SyntaxFactory.ObjectCreationExpression(SyntaxFactory.ParseTypeName("System.InvalidOperationException"))
                                    .WithArgumentList(SyntaxFactory.ArgumentList()))));
                    }
                    else if (!symbol.IsAbstract)
                    {
                        var methodBody = GetCreateExternalObjectMethodBody(symbolNameSyntax, symbol);
                        methodDecl = methodDecl.WithBody(methodBody);
                    }
                    else
                    {
                        methodDecl = methodDecl.WithSemicolonToken(GeneratorUtilities.Semicolon);
                    }
                    classDecl = classDecl.AddMembers(methodDecl);
                }
                // Only roots implement the interface; derived classes inherit it and reach it
                // through the overridden create method. The returned expression coalesces the
                // cache field with a call to the create method, so the method is called only while
                // the field is null. The expression itself does not store the result in the field.
                if (isRoot)
                {
                    var returnStmt = SyntaxFactory.ReturnStatement(
                        SyntaxFactory.BinaryExpression(
                            SyntaxKind.CoalesceExpression,
                            GeneratorUtilities.CreateThisOrBaseMemberAccess(ExternalObjectPropertyName, includeBase: true),
                            SyntaxFactory.InvocationExpression(
                                GeneratorUtilities.CreateThisOrBaseMemberAccess(
                                    CreateExternalObjectMethodName,
                                    includeBase: true))));
                    classDecl = classDecl.AddMembers(
                        CreateIWidgetInternalObjectImpl(returnStmt, false));
                }
                return classDecl;
            }
            else if (symbol.TypeKind == TypeKind.Struct)
            {
                // Structs have no cache field or create method. Each call constructs a new renamed
                // public type, passing this, which for a struct is a copy of the current value.
                var createExtensionObjectStmt = SyntaxFactory.ReturnStatement(
                    SyntaxFactory.ObjectCreationExpression(this.Generator.QualifiedRenameVisitor.Visit(symbol)).WithArgumentList(
                        GeneratorUtilities.ToArgumentList(
                            SyntaxFactory.ThisExpression())));
                var structDecl = SyntaxFactory.StructDeclaration(symbol.Name)
                    .WithModifiers(GeneratorUtilities.PartialTokenList)
                    .AddBaseListTypes(SyntaxFactory.SimpleBaseType(GetIWidgetInternalObjectType(false)))
                    .AddMembers(CreateIWidgetInternalObjectImpl(createExtensionObjectStmt, false));
                return structDecl;
            }
            else
            {
                //Interfaces, enums, delegates
                return null;
            }
        }

        /// <summary>
        /// Supplies the default expression, which accesses the implementation member of the symbol
        /// itself. The overload below wraps any given expression in a single return statement for
        /// the base implementation.
        /// </summary>
        protected virtual MemberDeclarationSyntax[] CreateIWidgetExternalObjectImpl(INamedTypeSymbol symbol, bool isXamarinForms)
        {
            var expression = GeneratorUtilities.CreateThisOrBaseMemberAccess(GetImplementationMember(symbol, symbol), includeBase: true);
            return this.CreateIWidgetExternalObjectImpl(symbol, isXamarinForms, expression);
        }
        protected MemberDeclarationSyntax[] CreateIWidgetExternalObjectImpl(INamedTypeSymbol symbol, bool isXamarinForms, ExpressionSyntax expression)
        {
            var getExternalObjectStmt = SyntaxFactory.ReturnStatement(expression);
            return base.CreateIWidgetExternalObjectImpl(symbol, isXamarinForms, new StatementSyntax[] { getExternalObjectStmt });
        }

        /// <summary>
        /// Instance members are reached through the containing type's implementation member, static
        /// members through the fully qualified containing type. If GetActualMemberSymbol maps to a
        /// different symbol, the container is cast to that symbol's type and the name is taken from
        /// it. Example: ((Actual)this.impl).Name. Indexers become element access, using arguments
        /// named after the indexer's parameters, so the generated indexer must declare parameters
        /// with the same names.
        /// </summary>
        protected internal ExpressionSyntax CreateMemberAccessExpression(ISymbol memberSymbol)
        {
            ExpressionSyntax containerExpression;
            if (!memberSymbol.IsStatic)
            {
                containerExpression = GeneratorUtilities.CreateThisOrBaseMemberAccess(
                    GetImplementationMember(memberSymbol.ContainingType, memberSymbol.ContainingType), includeBase: true);
            }
            else
            {
                var containingTypeSyntax = SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(memberSymbol.ContainingType);
                containerExpression = containingTypeSyntax;

            }

            // If the 'this' type is not the actual symbol's containing type because we are mimicking
            // a direct public class then we need to cast it.
            //
            var actualSymbol = ApiGenerator.GetActualMemberSymbol(memberSymbol);
            if (actualSymbol != memberSymbol)
            {
                var containingTypeSyntax = SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(actualSymbol.ContainingType);
                containerExpression = SyntaxFactory.ParenthesizedExpression(
                    SyntaxFactory.CastExpression(containingTypeSyntax, containerExpression));
            }

            var propSymbol = actualSymbol as IPropertySymbol;
            if (propSymbol != null && propSymbol.IsIndexer)
            {
                var argList = SyntaxFactory.SeparatedList<ArgumentSyntax>();
                foreach (var param in propSymbol.Parameters)
                {
                    argList = argList.Add(SyntaxFactory.Argument(SyntaxFactory.IdentifierName(param.Name)));
                }
                return SyntaxFactory.ElementAccessExpression(containerExpression).WithArgumentList(SyntaxFactory.BracketedArgumentList(argList));
            }
            return SyntaxFactory.MemberAccessExpression(
                SyntaxKind.SimpleMemberAccessExpression, containerExpression, SyntaxFactory.IdentifierName(actualSymbol.Name));
        }

        protected virtual void GetPropertyAccessorExpressions(
            ISymbol fieldOrPropertySymbol,
            IGTypeSymbol internalPropertyType,
            SplitPropertyItem splitPropertyItem,
            ExpressionSyntax implementationAccess,
            ExpressionSyntax memberAccess,
            ExpressionSyntax setterValue,
            out ExpressionSyntax getter,
            out ExpressionSyntax setter)
        {
            // Split properties get both expressions from the item's own Info delegates. A null
            // Info.Setter yields a null setter, which InitializePropertyAccessors then leaves
            // without a body.
            if (splitPropertyItem != null)
            {
                getter = splitPropertyItem.Info.Getter.Invoke(implementationAccess, memberAccess, splitPropertyItem);

                if (splitPropertyItem.Info.Setter == null)
                {
                    setter = null;
                }
                else
                {
                    setter = splitPropertyItem.Info.Setter.Invoke(implementationAccess, memberAccess, splitPropertyItem, setterValue);
                }
                return;
            }

            // Reads convert from the internal type with ConvertFromType. Writes assign the
            // ConvertToType result of the incoming value to the member. The setter is built even
            // for read-only members, and CreatePropertyAccessors drops it when needsSetter is
            // false.
            getter = Generator.ConvertFromType(
                internalPropertyType.TypeSymbol, memberAccess,
                fieldOrPropertySymbol.ContainingType);
            setter = SyntaxFactory.AssignmentExpression(
                SyntaxKind.SimpleAssignmentExpression, memberAccess, Generator.ConvertToType(
                internalPropertyType.TypeSymbol, setterValue,
                fieldOrPropertySymbol.ContainingType));
        }

        protected virtual void InitializePropertyAccessors(
            ISymbol fieldOrPropertySymbol,
            IGTypeSymbol internalPropertyType,
            SplitPropertyItem splitPropertyItem,
            DelegateWrapperInfo delegateWrapperInfo,
            bool needsSetter,
            ExpressionSyntax fromTypeExpression,
            ExpressionSyntax toTypeExpression,
            ref AccessorDeclarationSyntax getter,
            ref AccessorDeclarationSyntax setter, 
            ref SyntaxList<MemberDeclarationSyntax> additionalMembers)
        {
            // The getter always gets a body that returns the converted expression.
            getter = getter.WithBody(SyntaxFactory.Block(
                SyntaxFactory.SingletonList<StatementSyntax>(
                     SyntaxFactory.ReturnStatement(fromTypeExpression))));

            // On this error the setter keeps the null body it was created with, and it is still
            // returned when needsSetter is true.
            Generator.LogErrorIf(toTypeExpression == null && needsSetter, fieldOrPropertySymbol, "The property is get/set but somehow we didn't create a setter.");

            if (toTypeExpression != null)
            {
                setter = setter.WithBody(SyntaxFactory.Block(
                        SyntaxFactory.SingletonList<StatementSyntax>(
                            SyntaxFactory.ExpressionStatement(toTypeExpression))));
            }

            // The cast assumes the property's internal type is a named delegate type. The private
            // field added here is the one the wrapper's Get and Set calls pass by ref, so its name
            // must stay PreferredFieldName.
            if (delegateWrapperInfo != null)
            {
                DelegatesNeedingWrappers.Add((INamedTypeSymbol)internalPropertyType.TypeSymbol);

                additionalMembers = additionalMembers.Add(GeneratorUtilities.CreateSingleVariableField(
                    delegateWrapperInfo.WrapperType, delegateWrapperInfo.PreferredFieldName).
                    WithModifiers(GeneratorUtilities.PrivateTokenList));
            }
        }

        /// <summary>
        /// Returns the getter alone, or getter and setter, for a field or property being
        /// re-exposed. Non-interface types get forwarding bodies; interfaces get bodiless accessors
        /// ended by semicolons. Extra members such as wrapper fields are appended to
        /// additionalMembers for the caller to add to the type.
        /// </summary>
        private SyntaxList<AccessorDeclarationSyntax> CreatePropertyAccessors(
            ISymbol fieldOrPropertySymbol, 
            IGTypeSymbol internalPropertyType, 
            bool needsSetter, 
            ref SyntaxList<MemberDeclarationSyntax> additionalMembers, 
            SplitPropertyItem splitPropertyItem = null,
            DelegateWrapperInfo delegateWrapperInfo = null)
        {
            // Both accessors start with no body; they get bodies later or are ended with
            // semicolons.
            var getter = SyntaxFactory.AccessorDeclaration(SyntaxKind.GetAccessorDeclaration, (BlockSyntax)null);
            var setter = SyntaxFactory.AccessorDeclaration(SyntaxKind.SetAccessorDeclaration, (BlockSyntax)null);

            if (fieldOrPropertySymbol.ContainingType.TypeKind != TypeKind.Interface)
            {
                // Only logged; generation continues, and the delegate wrapper path is taken
                // because it is checked first below.
                if (splitPropertyItem != null && delegateWrapperInfo != null)
                {
                    Generator.LogError(fieldOrPropertySymbol, "A property cannot be both split and have a delegate wrapper.");
                }

                // implementationAccess is the implementation object itself, used by split-property
                // delegates. memberAccess is the specific member on it.
                ExpressionSyntax implementationAccess;
                if (fieldOrPropertySymbol.IsStatic)
                {
                    var containingTypeSyntax = SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(fieldOrPropertySymbol.ContainingType);
                    implementationAccess = containingTypeSyntax;
                }
                else
                {
                    implementationAccess = GeneratorUtilities.CreateThisOrBaseMemberAccess(
                        GetImplementationMember(fieldOrPropertySymbol.ContainingType, fieldOrPropertySymbol.ContainingType), includeBase: true);
                }

                var memberAccess = CreateMemberAccessExpression(fieldOrPropertySymbol);

                var valueId = SyntaxFactory.IdentifierName("value");

                ExpressionSyntax getterToInternalTypeExpression;
                ExpressionSyntax setterToInternalTypeExpression;

                // Emits getter Wrapper.Get(ref field, member) and setter member = Wrapper.Set(ref
                // field, value). The field is passed by ref, so the wrapper can keep state in it
                // between calls.
                if (delegateWrapperInfo != null)
                {
                    getterToInternalTypeExpression = 
                        GeneratorUtilities.CreateInvocationExpression(
                            GeneratorUtilities.CreateSimpleMemberAccess(delegateWrapperInfo.WrapperType, "Get"),
                                SyntaxFactory.Argument(SyntaxFactory.IdentifierName(delegateWrapperInfo.PreferredFieldName)).WithRefOrOutKeyword(GeneratorUtilities.RefToken),
                                SyntaxFactory.Argument(memberAccess));

                    setterToInternalTypeExpression =
                        SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression, memberAccess,
                        GeneratorUtilities.CreateInvocationExpression(
                            GeneratorUtilities.CreateSimpleMemberAccess(delegateWrapperInfo.WrapperType, "Set"),
                                SyntaxFactory.Argument(SyntaxFactory.IdentifierName(delegateWrapperInfo.PreferredFieldName)).WithRefOrOutKeyword(GeneratorUtilities.RefToken),
                                SyntaxFactory.Argument(valueId)));
                }
                else
                {
                    this.GetPropertyAccessorExpressions(fieldOrPropertySymbol, internalPropertyType, splitPropertyItem,
                        implementationAccess, memberAccess, valueId, 
                        out getterToInternalTypeExpression, out setterToInternalTypeExpression);
                }

                this.InitializePropertyAccessors(fieldOrPropertySymbol, internalPropertyType, 
                    splitPropertyItem, delegateWrapperInfo, needsSetter, 
                    getterToInternalTypeExpression, setterToInternalTypeExpression, 
                    ref getter, ref setter, ref additionalMembers);
            }
            else
            {
                getter = getter.WithSemicolonToken(GeneratorUtilities.Semicolon);
                setter = setter.WithSemicolonToken(GeneratorUtilities.Semicolon);
            }

            // The setter is built in both branches, but it is only returned when the property
            // needs one.
            if (needsSetter)
            {
                return SyntaxFactory.List<AccessorDeclarationSyntax>(new AccessorDeclarationSyntax[] { getter, setter });
            }
            else
            {
                return SyntaxFactory.SingletonList(getter);
            }
        }
    }
}
