/*
 * Generates C# members, with Roslyn syntax factories, for properties that carry the
 * WidgetPropertyToFlattenAttribute. One path builds a partial class of internal "Lazy" getter
 * properties: each one creates and fills the inner object on first read, for flattened properties
 * whose setter can't be reached directly. The other path emits, into a caller's member list, a
 * private backing field, an optional weak handler field, a PropertyChanged relay method and a
 * SyncFlattened method that swaps the tracked inner object and moves the event hook from the old
 * value to the new one. Naming helpers keep the generated member names consistent between these
 * paths and callers.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
namespace Infragistics.ApiGenerator
{
    internal class FlattenedPropertyHelper
    {
        /// <summary>
        /// Owning generator, used for error logging, split-property lookup, default-value
        /// expressions, member sorting and #if wrapping.
        /// </summary>
        internal readonly ApiGenerator Generator;

        internal FlattenedPropertyHelper(ApiGenerator generator)
        {
            this.Generator = generator;
        }

        /// <summary>
        /// Emits at most one partial declaration for the type, holding a Lazy property for each
        /// flattened property that ShouldUseLazyPropertyForSetter selects; nothing is added when no
        /// property qualifies.
        /// </summary>
        internal void AddLazySetterPropertiesPartialClass(CompilationBuilder builder, INamedTypeSymbol symbol)
        {
            if (symbol == null)
            {
                return;
            }

            // Created lazily on the first qualifying property, so types with no such property
            // produce no partial class at all.
            TypeDefinition typeDef = null;
            foreach (IPropertySymbol property in symbol.GetMembers().OfType<IPropertySymbol>())
            {
                // we only care about flattened properties
                if (this.GetFlattenAttribute(property) == null)
                {
                    continue;
                }


                // we only add the lazy setter in the case where we can't just use the original property with a setter
                if (!this.ShouldUseLazyPropertyForSetter(property))
                {
                    continue;
                }

                // The class-kind check runs only once a qualifying property is found, so a struct
                // or interface without flattened lazy properties is not reported.
                if (typeDef == null)
                {
                    if (symbol.TypeKind != TypeKind.Class)
                    {
                        this.Generator.LogError(symbol, "The ApiGenerator is not expecting a flattened property of something other than a class.");
                        // Returns without adding anything, so a non-class type gets no partial
                        // declaration even if later properties would qualify.
                        return;
                    }

                    typeDef = new ClassDefinition(SyntaxFactory.ClassDeclaration(symbol.Name).WithModifiers(GeneratorUtilities.PartialTokenList));
                }

                // Emitted body of the Lazy getter: if the inner property is null, build a new
                // instance, copy default values onto it, store it, then return the inner property.
                string lazySetterName = this.GetLazySetterPropertyName(property);

                ExpressionSyntax innerPropertyAccessor = GeneratorUtilities.CreateThisOrBaseMemberAccess(property.Name, true);

                List<StatementSyntax> getterStatements = new List<StatementSyntax>();

                List<StatementSyntax> initSplitterStatements = new List<StatementSyntax>();
                // The generated code calls the property type's parameterless constructor, so that
                // type must provide one.
                initSplitterStatements.Add(GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, "newObject",
                    SyntaxFactory.ObjectCreationExpression(SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(property.Type)).WithArgumentList(SyntaxFactory.ArgumentList())));

                // Ordering by name makes the emitted assignments stable across runs; split items
                // whose default-value expression comes back null get no assignment, and the object
                // keeps its constructor values for them.
                foreach (SplitPropertyItem splitItem in this.Generator.GetSplitPropertyInfo(property).OrderBy(p => p.Name))
                {
                    ExpressionSyntax sourceValue = this.Generator.GetDynamicDefaultValue(SyntaxFactory.ThisExpression(), property, splitItem.AssociatedProperty, false);

                    if (sourceValue != null)
                    {
                        initSplitterStatements.Add(SyntaxFactory.ExpressionStatement(GeneratorUtilities.Assign(
                            GeneratorUtilities.CreateSimpleMemberAccess("newObject", splitItem.AssociatedProperty.Name),
                            sourceValue)));
                    }

                }

                // Storing newObject back into the original property is what makes later reads
                // return the same instance instead of building a new one each time.
                initSplitterStatements.Add(SyntaxFactory.ExpressionStatement(GeneratorUtilities.Assign(innerPropertyAccessor, SyntaxFactory.IdentifierName("newObject"))));

                getterStatements.Add(SyntaxFactory.IfStatement(
                    GeneratorUtilities.EqualsNull(true, innerPropertyAccessor),
                    SyntaxFactory.Block(initSplitterStatements)));

                getterStatements.Add(
                    SyntaxFactory.ReturnStatement(innerPropertyAccessor));

                // Passing null as the second accessor argument, so only the getter block is
                // supplied.
                PropertyDeclarationSyntax propertyDef = SyntaxFactory.PropertyDeclaration(
                    SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(property.Type),
                    lazySetterName).WithModifiers(GeneratorUtilities.InternalTokenList).WithAccessorList(GeneratorUtilities.CreatePropertyAccessors(
                    SyntaxFactory.Block(getterStatements), null));

                typeDef.Properties.Add(new MemberDeclarationItem(lazySetterName, propertyDef));
            }

            if (typeDef != null)
            {
                // Sorting with the generator's comparer before creating the type keeps member
                // order deterministic.
                typeDef.SortMembers(this.Generator.MemberItemComparer);

                // The partial type is wrapped by WithIfDef for the source symbol and filed under
                // that symbol's namespace as an internal partial type.
                builder.AddType(GeneratorUtilities.GetNamespace(symbol), this.Generator.WithIfDef(symbol, typeDef.CreateType(isPartial: true)), GeneratedTypeKind.InternalPartialType);
            }
        }

        /// <summary>
        /// Adds nothing unless the property is flattened. Emitted names derive from the property
        /// name, so for "Layout" the members are _flattenedLayout, _flattenedLayoutHandler,
        /// OnFlattenedLayoutPropChanged and SyncFlattenedLayout; useWeakHandler picks between a
        /// weak handler object and a direct += / -= hookup.
        /// </summary>
        internal void AddSyncFlattenedPropertyMembers(List<MemberDeclarationSyntax> members, TypeBuilder builder, IPropertySymbol property, ExpressionSyntax implementationExpression, bool useWeakHandler)
        {
            if (this.GetFlattenAttribute(property) == null)
            {
                return;
            }

            // Holds the inner object last seen by the sync method; the sync method compares
            // against it to decide whether any rehooking is needed.
            string fieldName = "_flattened" + property.Name;

            members.Add(GeneratorUtilities.CreateSingleVariableField(
                SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(property.Type), fieldName).WithModifiers(GeneratorUtilities.PrivateTokenList));

            // add a field for the handler
            string handlerName = "_flattened" + property.Name + "Handler";
            // The weak handler type is built from the renamed containing type of the property.
            QualifiedNameSyntax weakHandlerType = GeneratorUtilities.CreateWeakPropertyChangedHandler(builder.Generator.QualifiedRenameVisitor.Visit(property.ContainingType));

            if (useWeakHandler)
            {
                members.Add(GeneratorUtilities.CreateSingleVariableField(weakHandlerType, handlerName).WithModifiers(GeneratorUtilities.PrivateTokenList));
            }

            // add the event handler for the inner item
            string flattenedInpcChangedMethodName = "OnFlattened" + property.Name + "PropChanged";

            List<StatementSyntax> chainChangedStatements = new List<StatementSyntax>();
            // The builder supplies the relay body, fed with e.PropertyName, so changes on the
            // inner object are reported as changes of the flattened properties.
            builder.AddFlattenedPropertyChangeStatements(property,
                GeneratorUtilities.CreateSimpleMemberAccess(SyntaxFactory.IdentifierName("e"), "PropertyName"),
                chainChangedStatements);

            members.Add(SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, flattenedInpcChangedMethodName)
                .WithModifiers(GeneratorUtilities.PrivateTokenList)
                .WithParameterList(GeneratorUtilities.ToParameterList(
                    GeneratorUtilities.ToParameter("sender", GeneratorUtilities.Object),
                    GeneratorUtilities.ToParameter("e", GeneratorUtilities.PropertyChangedEventArgs)))
                .WithBody(SyntaxFactory.Block(chainChangedStatements)));

            // add our sync method

            string syncMethodName = this.GetSyncFlattenedMethodName(property);

            // Emitted sync method: read the cached value and the current one, return early if
            // unchanged, unhook the old value, cache the new one, then hook it.
            List<StatementSyntax> updateFlattenedStatements = new List<StatementSyntax>();
            // oldValue = _flatened
            updateFlattenedStatements.Add(GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, "oldValue",
                SyntaxFactory.IdentifierName(fieldName)));

            // newValue = forceUnhook ? null : implementationExpression.PropertyName
            updateFlattenedStatements.Add(GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, "newValue",
                SyntaxFactory.ConditionalExpression(
                    SyntaxFactory.IdentifierName("forceUnhook"), GeneratorUtilities.Null,
                    GeneratorUtilities.CreateSimpleMemberAccess(implementationExpression, property.Name))));

            // if oldValue == newValue
            updateFlattenedStatements.Add(SyntaxFactory.IfStatement(
                SyntaxFactory.BinaryExpression(SyntaxKind.EqualsExpression, SyntaxFactory.IdentifierName("oldValue"), SyntaxFactory.IdentifierName("newValue")),
                SyntaxFactory.ReturnStatement(null))); // return

            if (useWeakHandler)
            {
                // if _handler != null { _handler.Detach(); _handler = null; };
                updateFlattenedStatements.Add(SyntaxFactory.IfStatement(GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName(handlerName)),
                    SyntaxFactory.Block(
                    SyntaxFactory.ExpressionStatement(
                        GeneratorUtilities.CreateMethodInvocation("Detach", SyntaxFactory.IdentifierName(handlerName))),
                    SyntaxFactory.ExpressionStatement(GeneratorUtilities.Assign(SyntaxFactory.IdentifierName(handlerName), GeneratorUtilities.Null)))));
            }
            else
            {
                // if old value is inpc, we should unhook inpc
                updateFlattenedStatements.AddRange(GeneratorUtilities.GetHookInpcPropertyChangedStatements(SyntaxFactory.IdentifierName("oldValue"),
                    GeneratorUtilities.CreateThisOrBaseMemberAccess(flattenedInpcChangedMethodName, true), "oldInpc", false));
            }

            // _field = newValue
            updateFlattenedStatements.Add(SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression, SyntaxFactory.IdentifierName(fieldName), SyntaxFactory.IdentifierName("newValue"))));

            // The weak handler is created only when the new value implements
            // INotifyPropertyChanged; otherwise the handler field stays null after the detach
            // above.
            if (useWeakHandler)
            {
                // create/start using a weak handler
                updateFlattenedStatements.Add(
                     GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, "newInpc",
                     GeneratorUtilities.As(SyntaxFactory.IdentifierName("newValue"), GeneratorUtilities.INotifyPropertyChangedInterface)));

                // The handler receives this instance, the new source and a lambda that forwards
                // (i, o, e) to the relay method; its OnEvent is then added to PropertyChanged.
                updateFlattenedStatements.Add(SyntaxFactory.IfStatement(
                    GeneratorUtilities.EqualsNull(false, SyntaxFactory.IdentifierName("newInpc")),
                    SyntaxFactory.Block(
                        SyntaxFactory.ExpressionStatement(GeneratorUtilities.Assign(
                            SyntaxFactory.IdentifierName(handlerName),
                            SyntaxFactory.ObjectCreationExpression(weakHandlerType)
                            .WithArgumentList(GeneratorUtilities.ToArgumentList(
                                SyntaxFactory.ThisExpression(),
                                SyntaxFactory.IdentifierName("newInpc"),
                                SyntaxFactory.ParenthesizedLambdaExpression(GeneratorUtilities.ToParameterList("i", "o", "e"), GeneratorUtilities.CreateMethodInvocation(
                                    flattenedInpcChangedMethodName,
                                    SyntaxFactory.IdentifierName("i"),
                                    SyntaxFactory.IdentifierName("o"),
                                    SyntaxFactory.IdentifierName("e"))))))),
                        SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.AddAssignmentExpression,
                            SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
                            SyntaxFactory.IdentifierName("newInpc"), SyntaxFactory.IdentifierName("PropertyChanged")),
                            GeneratorUtilities.CreateSimpleMemberAccess(SyntaxFactory.IdentifierName(handlerName), "OnEvent"))))));
            }
            else
            {
                // The trailing true here, against false for oldValue above, selects hooking rather
                // than unhooking in the shared helper.
                updateFlattenedStatements.AddRange(GeneratorUtilities.GetHookInpcPropertyChangedStatements(SyntaxFactory.IdentifierName("newValue"),
                    GeneratorUtilities.CreateThisOrBaseMemberAccess(flattenedInpcChangedMethodName, true), "newInpc", true));
            }

            members.Add(SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, syncMethodName)
                        .WithModifiers(GeneratorUtilities.PrivateTokenList)
                        .WithParameterList(
                            GeneratorUtilities.ToParameterList("forceUnhook", GeneratorUtilities.Bool))
                        .WithBody(SyntaxFactory.Block(updateFlattenedStatements)));
        }

        /// <summary>
        /// Decides whether the source property can be written directly, so no Lazy wrapper is
        /// needed. Value types and properties without a setter return true; otherwise the setter's
        /// accessibility is checked via CanAccess, falling back to the property's own accessibility
        /// when that yields null, and to false when both do.
        /// </summary>
        private bool CanDirectlyAccessSourceProperty(IPropertySymbol symbol)
        {
            if (symbol.Type.IsValueType)
                return true;

            IMethodSymbol setMethod = symbol.SetMethod;
            if (setMethod == null)
                return true;

            return setMethod.DeclaredAccessibility.CanAccess() ?? symbol.DeclaredAccessibility.CanAccess() ?? false;
        }

        /// <summary>
        /// Joins the flatten-attribute prefixes of the properties on the in-progress stack.
        /// Enumerating the reversed stack goes from oldest to newest while each prefix is
        /// prepended, so the newest comes first: pushing A (prefix "a") then B (prefix "b") yields
        /// "ba". An empty stack yields an empty string.
        /// </summary>
        internal string GetCurrentPropertyPrefix()
        {
            string prefix = string.Empty;
            foreach (IPropertySymbol property in this._splitPropertiesInProgress.Reverse())
            {
                // Assumes each stacked property has the flatten attribute and that its first
                // constructor argument is the prefix string; a property without the attribute
                // would make GetFlattenAttribute return null here.
                prefix = GetFlattenAttribute(property).ConstructorArguments[0].GetString() + prefix;
            }

            return prefix;
        }

        private AttributeData GetFlattenAttribute(IPropertySymbol property)
        {
            // Looks the attribute up by its class name taken from typeof, rather than by symbol.
            return property.GetAttributes().GetAttribute(typeof(WidgetPropertyToFlattenAttribute).Name);
        }

        private string GetLazySetterPropertyName(IPropertySymbol property)
        {
            return "Lazy" + property.Name;
        }

        internal string GetSyncFlattenedMethodName(IPropertySymbol property)
        {
            return "SyncFlattened" + property.Name;
        }

        internal bool IsFlattenedProperty(IPropertySymbol property)
        {
            return property != null && this.GetFlattenAttribute(property) != null;
        }

        /// <summary>
        /// Properties whose split members are being generated, innermost on top; read by
        /// GetCurrentPropertyPrefix.
        /// </summary>
        private readonly Stack<IPropertySymbol> _splitPropertiesInProgress = new Stack<IPropertySymbol>();

        internal bool ShouldUseLazyPropertyForSetter(IPropertySymbol property)
        {
            // Computes direct accessibility first and passes it to the overload that makes the
            // decision.
            return this.ShouldUseLazyPropertyForSetter(property, CanDirectlyAccessSourceProperty(property));
        }
        /// <summary>
        /// Returns true if we need this property to be observable in some way since it won't be reflected by the change of another property.
        /// </summary>
        /// <param name="property">The flattened property in the layout-like class with the name transform attribute.</param>
        /// <returns>True if the property needs an available setter we can use to push values back up to the original object.</returns>
        private bool ShouldUseLazyPropertyForSetter(IPropertySymbol property, bool canAccessDirectly)
        {
            if (canAccessDirectly)
            {
                return false;
            }

            // A static property is excluded even when its setter can't be reached directly.
            if (property.IsStatic)
            {
                return false;
            }

            return true;
        }
    }
}
