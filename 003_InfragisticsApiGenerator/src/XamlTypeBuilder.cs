/*
 * Generates XAML wrapper types in which selected properties of a wrapped inner object become
 * dependency properties and stay in sync in both directions. CreatePropertyItem emits each
 * registration field and the CLR property. Its change callback writes the new value into the inner
 * object through a generated SetInnerProperty helper, which records the property's name in a
 * hidden field for the length of the write. The prop-changed body copies inner-object changes back
 * into the dependency properties. The notification impl body returns early when the incoming name
 * equals the recorded one, so a write the wrapper started is not echoed back. Subclasses supply
 * the platform's DependencyProperty, key and callback types.
 */
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Reflection;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Text;
using Microsoft.CodeAnalysis.Formatting;
using Microsoft.CodeAnalysis.Simplification;
using Microsoft.CodeAnalysis.Options;

namespace Infragistics.ApiGenerator {
    using static GeneratorUtilities;
    using static DocumentCommentUtilities;

    internal abstract class XamlTypeBuilder : NativeTypeBuilder {
        /// <summary>
        /// Target of the generated registration call for writeable properties: the expression
        /// Infragistics.DependencyPropertyUtilities.Register, built once and reused for every
        /// property.
        /// </summary>
        private static readonly MemberAccessExpressionSyntax IGDependencyPropertyRegisterMethod = SyntaxFactory.MemberAccessExpression(
            SyntaxKind.SimpleMemberAccessExpression,
            SyntaxFactory.MemberAccessExpression(
                SyntaxKind.SimpleMemberAccessExpression,
                SyntaxFactory.IdentifierName("Infragistics"),
                SyntaxFactory.IdentifierName("DependencyPropertyUtilities")
            ),
            SyntaxFactory.IdentifierName("Register")
        );
        /// <summary>
        /// Used instead of Register for read-only properties; its result is stored in the private
        /// key field rather than the public identifier field.
        /// </summary>
        private static readonly MemberAccessExpressionSyntax IGDependencyPropertyRegisterReadOnlyMethod = SyntaxFactory.MemberAccessExpression(
            SyntaxKind.SimpleMemberAccessExpression,
            SyntaxFactory.MemberAccessExpression(
                SyntaxKind.SimpleMemberAccessExpression,
                SyntaxFactory.IdentifierName("Infragistics"),
                SyntaxFactory.IdentifierName("DependencyPropertyUtilities")
            ),
            SyntaxFactory.IdentifierName("RegisterReadOnly")
        );
        /// <summary>
        /// The generated code refers to this method and the field below by name, so the emitted
        /// declarations, callbacks and guards must all use these same constants.
        /// </summary>
        private const string SetInnerPropertyMethodName = "SetInnerProperty";
        private const string InnerPropertyNameField = "_innerPropertyBeingSet";

        protected abstract TypeSyntax DependencyPropertyKeyType { get; }

        protected abstract TypeSyntax DependencyPropertyType { get; }

        protected abstract TypeSyntax PropertyChangedCallbackType { get; }

        protected XamlTypeBuilder(XamlApiGenerator generator) : base(generator) {
        }

        /// <summary>
        /// Emits an internal static SetInnerProperty(d, newValue, setter, propertyName) helper. If
        /// sealedTypeParameter is null, d is a type parameter T constrained to the declaring type,
        /// so derived generated types can pass themselves and still get a typed setter. Otherwise
        /// the sealed type is used directly and no generic parameter is emitted. The body saves the
        /// old field value, stores propertyName, runs setter(d, newValue) inside try, and restores
        /// the saved value in finally, so nested writes unwind correctly and an exception never
        /// leaves a stale name behind.
        /// </summary>
        static void AddSetInnerPropertyMethod(TypeDefinition definition, TypeSyntax sealedTypeParameter) {
            var method = SyntaxFactory.MethodDeclaration(Void, SetInnerPropertyMethodName)
                .WithModifiers(SyntaxFactory.TokenList(SyntaxFactory.Token(SyntaxKind.InternalKeyword), SyntaxFactory.Token(SyntaxKind.StaticKeyword)));
            if (sealedTypeParameter == null)
                method = method.WithTypeParameterList(ToTypeParameterList("T"));
            var dType = sealedTypeParameter ?? SyntaxFactory.IdentifierName("T");
            method = method.WithParameterList(ToParameterList(
                ToParameter("d", dType),
                ToParameter("newValue", Object),
                ToParameter("setter", SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("System"), SyntaxFactory.GenericName("Action").WithTypeArgumentList(SyntaxFactory.TypeArgumentList(SyntaxFactory.SeparatedList<TypeSyntax>(new TypeSyntax[] { dType, Object }))))),
                ToParameter("propertyName", String)));
            // The constraint names the type by its bare declaration identifier, so T accepts the
            // root generated type and anything derived from it.
            if (sealedTypeParameter == null)
                method = method.WithConstraintClauses(SyntaxFactory.SingletonList(
                    SyntaxFactory.TypeParameterConstraintClause(SyntaxFactory.IdentifierName("T"))
                        .WithConstraints(SyntaxFactory.SingletonSeparatedList<TypeParameterConstraintSyntax>(
                            SyntaxFactory.TypeConstraint(SyntaxFactory.IdentifierName(definition.Declaration.Identifier.Text))))));

            method = method.WithBody(SyntaxFactory.Block(
                CreateSingleVariableLocal(
                    Var,
                    "oldProperty",
                    CreateSimpleMemberAccess(
                        SyntaxFactory.IdentifierName("d"),
                        InnerPropertyNameField)),
                SyntaxFactory.ExpressionStatement(
                    Assign(
                        CreateSimpleMemberAccess(
                            SyntaxFactory.IdentifierName("d"),
                            InnerPropertyNameField),
                        SyntaxFactory.IdentifierName("propertyName"))),
                SyntaxFactory.TryStatement()
                    .WithBlock(SyntaxFactory.Block(
                        SyntaxFactory.SingletonList<StatementSyntax>(
                            SyntaxFactory.ExpressionStatement(
                                SyntaxFactory.InvocationExpression(
                                    SyntaxFactory.IdentifierName("setter"))
                                    .WithArgumentList(ToArgumentList(
                                        SyntaxFactory.IdentifierName("d"),
                                        SyntaxFactory.IdentifierName("newValue")))))))
                    .WithFinally(SyntaxFactory.FinallyClause(
                        SyntaxFactory.Block(
                            SyntaxFactory.SingletonList<StatementSyntax>(
                                SyntaxFactory.ExpressionStatement(
                                    Assign(
                                        CreateSimpleMemberAccess(
                                            SyntaxFactory.IdentifierName("d"),
                                            InnerPropertyNameField),
                                        SyntaxFactory.IdentifierName("oldProperty")))))))));
            // Registered under the method's own name so it is emitted with the rest of the type
            // definition's methods.
            definition.Methods.Add(new MemberDeclarationItem(method.Identifier.Text, method));
        }

        /// <summary>
        /// Extends the base prop-changed body with a leading if/else. When the name is null or
        /// empty, every dependency property is refreshed from the inner object. Otherwise a switch
        /// on the name refreshes only the matching property, with one case per property. The same
        /// set statements are built once and placed in both branches. Properties under a
        /// preprocessor symbol are wrapped in #if/#endif in both branches.
        /// </summary>
        protected override SyntaxList<StatementSyntax> CreatePropChangedMethodBody(bool isBaseImplementation, string propertyNameParameter, INamedTypeSymbol symbol, INamedTypeSymbol rootGeneratedINPCSymbol) {
            var body = base.CreatePropChangedMethodBody(isBaseImplementation, propertyNameParameter, symbol, rootGeneratedINPCSymbol);
            // Sorting by name keeps the output stable from run to run. Because #if groups are only
            // merged for consecutive properties, properties sharing an ifdef get one block only
            // when they are adjacent by name.
            var dependencyProperties = symbol.GetMembers().OfType<IPropertySymbol>().Where(p => Generator.ShouldIncludeMember(p) && IsDependencyProperty(p)).OrderBy(p => p.Name).ToArray();
            if (dependencyProperties.Length > 0) {
                var dependencyPropertyChecks = SyntaxFactory.Block();
                var dependencyPropertySwitch = SyntaxFactory.SwitchStatement(SyntaxFactory.IdentifierName(propertyNameParameter));
                string currentIfDef = null;
                var currentIfDefStatements = new List<StatementSyntax>();
                var currentIfDefSections = new List<SwitchSectionSyntax>();
                foreach (var property in dependencyProperties) {
                    var sectionStatements = CreateSetCurrentValueStatement(property);
                    var ifDef = Generator.GetIfDef(property);

                    // When flattened sync helpers apply, the sync method is called with false
                    // ahead of the value copies. For example, two set statements become a
                    // three-element array with the helper call at index 0.
                    if (NeedsSyncFlattenHelperMethodsResolved(property)) {
                        var helperCall = CreateThisOrBaseMethodInvocation(Generator.FlattenedPropertyHelper.GetSyncFlattenedMethodName(property), true, ToArgumentList(CreateLiteralExpression(false)));
                        var statements = new StatementSyntax[sectionStatements.Length + 1];
                        statements[0] = helperCall;
                        sectionStatements.CopyTo(statements, 1);
                        sectionStatements = statements;
                    }

                    var section = SyntaxFactory.SwitchSection(
                        SyntaxFactory.SingletonList<SwitchLabelSyntax>(SyntaxFactory.CaseSwitchLabel(CreateLiteralExpression(property.Name))),
                        SyntaxFactory.List(sectionStatements).Add(SyntaxFactory.BreakStatement()));

                    // The ifdef changed from the previous property. Open a new #if when the new
                    // ifdef is non-empty, and close the previous group when one was open. Example:
                    // A (none), B ("X"), C ("X") gives A bare, #if X before B, nothing before C,
                    // and one #endif after C, added after the loop.
                    if (currentIfDef != ifDef) {
                        if (!string.IsNullOrEmpty(ifDef)) {
                            section = section.AddLeadingTrivia(CreateIfDirective(SyntaxFactory.IdentifierName(ifDef)));
                            // The section was already built from the array, so the first statement
                            // needs its own directive for the null-or-empty branch; the two trivia
                            // additions do not share state.
                            sectionStatements[0] = sectionStatements[0].AddLeadingTrivia(CreateIfDirective(SyntaxFactory.IdentifierName(ifDef)));
                        }

                        if (currentIfDef != null) {
                            currentIfDefStatements.AddEndIf();
                            currentIfDefSections.AddEndIf();
                        }
                        currentIfDef = ifDef;
                    }

                    currentIfDefStatements.AddRange(sectionStatements);
                    currentIfDefSections.Add(section);
                }

                // Closes the group left open by the final property, in both the statement list and
                // the switch sections.
                if (currentIfDef != null) {
                    currentIfDefStatements.AddEndIf();
                    currentIfDefSections.AddEndIf();
                }

                dependencyPropertySwitch = dependencyPropertySwitch.AddSections(currentIfDefSections.ToArray());

                dependencyPropertyChecks = dependencyPropertyChecks.AddStatements(currentIfDefStatements.ToArray());

                var setCurrentValueBlock = SyntaxFactory.Block(dependencyPropertySwitch);
                // Inserted at index 0 so the dependency-property values are updated before the
                // base body's own notification logic runs.
                body = body.Insert(0, SyntaxFactory.IfStatement(IsStringNullOrEmpty(SyntaxFactory.IdentifierName(propertyNameParameter)), dependencyPropertyChecks, SyntaxFactory.ElseClause(setCurrentValueBlock)));
            }
            return body;
        }

        /// <summary>
        /// Guards the notification impl: if the reported name equals the name SetInnerProperty is
        /// currently recording, the change came from the wrapper's own write into the inner object
        /// and is dropped. Without this guard, the callback would write to the inner object, the
        /// inner object would notify, and the value would be copied back into the same property.
        /// </summary>
        protected override SyntaxList<StatementSyntax> CreatePropChangedMethodImplBody(ExpressionSyntax propertyName) {
            return base.CreatePropChangedMethodImplBody(propertyName)
                .Insert(0, SyntaxFactory.IfStatement(
                        SyntaxFactory.BinaryExpression(
                            SyntaxKind.EqualsExpression,
                            propertyName,
                            SyntaxFactory.IdentifierName(InnerPropertyNameField)),
                    SyntaxFactory.ReturnStatement()));
        }

        /// <summary>
        /// Non-dependency properties fall back to the base builder. For a dependency property named
        /// "Width", this produces a "WidthProperty" identifier field and a Width CLR property
        /// backed by GetValue and SetValue. A read-only property also gets a private
        /// "WidthPropertyKey" field from RegisterReadOnly. Its public field is then read from
        /// key.DependencyProperty, and its CLR setter is private and writes through the key.
        /// </summary>
        protected internal override MemberDeclarationItem CreatePropertyItem(IPropertySymbol symbol, string newPropertyName, SplitPropertyItem splitPropertyItem, DocumentationCommentTriviaSyntax splitPropertyDocComment) {
            if (!IsDependencyProperty(symbol))
                return base.CreatePropertyItem(symbol, newPropertyName, splitPropertyItem, splitPropertyDocComment);

            // A split property carries its own exposed type; otherwise the type comes from the
            // inner symbol's type.
            IGTypeSymbol propertyType = splitPropertyItem == null ? IGTypeSymbol.FromType(symbol.Type, Generator) : splitPropertyItem.Info.PropertyType;
            TypeSyntax bindingPropertyType = propertyType.TypeSyntax;
            TypeSyntax containingType = Generator.QualifiedRenameVisitor.Visit(symbol.ContainingType);

            ExpressionSyntax defaultValue = Generator.GetDefaultValue(symbol, splitPropertyItem, true);
            var dependencyPropertyName = newPropertyName + "Property";
            string dependencyPropertyKeyName = dependencyPropertyName + "Key";

            // DependencyPropertyKey for readonly dependency properties
            bool isWriteable = Generator.NeedsPropertySetter(symbol, splitPropertyItem);

            var members = SyntaxFactory.List<MemberDeclarationSyntax>();

            ExpressionSyntax changedCallback;
            // Read-only properties never push values into the inner object, so no callback is
            // needed. The null is cast to the platform callback type so the generated call stays
            // typed.
            if (!isWriteable) {
                changedCallback = SyntaxFactory.CastExpression(PropertyChangedCallbackType, GeneratorUtilities.Null);
            } else {
                // The inner member is reached as c.<implementation property>.<inner name>, with c
                // being the lambda parameter that SetInnerProperty passes the wrapper to.
                var innerInstance = CreateSimpleMemberAccess("c", ImplementationPropertyName);

                var member = CreateSimpleMemberAccess(innerInstance, symbol.Name);
                // v arrives as object from e.NewValue and is cast to the exposed binding type
                // before any conversion.
                var castValue = SyntaxFactory.ParenthesizedExpression(SyntaxFactory.CastExpression(bindingPropertyType, SyntaxFactory.IdentifierName("v")));

                ExpressionSyntax assignMemberValue;
                // The value reaches the inner member in one of three ways: through a delegate
                // wrapper, by plain type conversion, or through the split item's own setter.
                DelegateWrapperInfo wrapperInfo = DelegateWrapperBuilder.GetWrapperInfo(symbol, propertyType, newPropertyName, splitPropertyItem, this);
                // A delegate-typed property gets a private per-instance wrapper field. The
                // assignment becomes WrapperType.Set(ref c.<field>, value), so the wrapper
                // instance is kept in the field, and the inner member receives Set's result. The
                // delegate type is also recorded so its wrapper type gets generated.
                if (wrapperInfo != null) {
                    ((NativeTypeBuilder)this).DelegatesNeedingWrappers.Add((INamedTypeSymbol)symbol.Type);
                    members = members.Add(CreateSingleVariableField(wrapperInfo.WrapperType, wrapperInfo.PreferredFieldName, null).WithModifiers(GeneratorUtilities.PrivateTokenList));
                    assignMemberValue = AssignTo(
                        CreateInvocationExpression(
                            CreateSimpleMemberAccess(wrapperInfo.WrapperType, "Set"),
                            new[] {
                                SyntaxFactory.Argument(CreateSimpleMemberAccess(SyntaxFactory.IdentifierName("c"), wrapperInfo.PreferredFieldName)).WithRefOrOutKeyword(RefToken),
                                SyntaxFactory.Argument(castValue)
                            }),
                        member);
                } else if (splitPropertyItem == null) {
                    // Converts from the wrapper's exposed type back to the inner member's declared
                    // type.
                    assignMemberValue = AssignTo(Generator.ConvertToType(symbol.Type, castValue, symbol.ContainingType, symbol), member);
                } else {
                    // Split items decide themselves how the exposed value maps onto the inner
                    // member.
                    assignMemberValue = splitPropertyItem.Info.Setter(innerInstance, member, splitPropertyItem, castValue);
                }

                // Callback shape: (d, e) => SetInnerProperty((Owner)d, e.NewValue, (c, v) =>
                // <assignment>, "<inner name>"). The inner member name is what gets recorded,
                // which is the name the impl guard compares incoming notifications against.
                changedCallback =
                    SyntaxFactory.ParenthesizedLambdaExpression(
                        SyntaxFactory.Block(
                            SyntaxFactory.SingletonList<StatementSyntax>(
                                SyntaxFactory.ExpressionStatement(
                                    SyntaxFactory.InvocationExpression(
                                        SyntaxFactory.IdentifierName(SetInnerPropertyMethodName))
                                    .WithArgumentList(
                                        ToArgumentList(
                                            SyntaxFactory.CastExpression(
                                                containingType,
                                                SyntaxFactory.IdentifierName("d")),
                                            SyntaxFactory.MemberAccessExpression(
                                                SyntaxKind.SimpleMemberAccessExpression,
                                                SyntaxFactory.IdentifierName("e"),
                                                SyntaxFactory.IdentifierName("NewValue")),
                                            SyntaxFactory.ParenthesizedLambdaExpression(assignMemberValue)
                                                .WithParameterList(ToParameterList("c", "v")),
                                            CreateLiteralExpression(symbol.Name)))))))
                        .WithParameterList(
                            ToParameterList("d", "e"));
            }

            // Registration arguments in order: the exposed property name, typeof the binding type,
            // typeof the owner type, the default value, and the callback (a typed null for
            // read-only properties).
            var registerExp = SyntaxFactory.InvocationExpression(isWriteable ? IGDependencyPropertyRegisterMethod : IGDependencyPropertyRegisterReadOnlyMethod)
                                        .WithArgumentList(
                                            ToArgumentList(
                                                CreateLiteralExpression(newPropertyName),
                                                SyntaxFactory.TypeOfExpression(bindingPropertyType),
                                                SyntaxFactory.TypeOfExpression(containingType),
                                                defaultValue,
                                                changedCallback));

            FieldDeclarationSyntax keyDecl = null;
            // The key field exists only for read-only properties and holds the RegisterReadOnly
            // result.
            if (!isWriteable) {
                keyDecl = CreateSingleVariableField(
                                    DependencyPropertyKeyType,
                                    dependencyPropertyKeyName,
                                    registerExp
                                    )
                                .WithModifiers(GeneratorUtilities.PrivateStaticReadOnlyTokenList);
            }

            FieldDeclarationSyntax declaration;

            if (isWriteable) {
                declaration = CreateSingleVariableField(
                    DependencyPropertyType,
                    dependencyPropertyName,
                    registerExp);
            }
            else {
                // The public identifier of a read-only property is taken from the key's
                // DependencyProperty, so only code holding the private key can set it.
                declaration = CreateSingleVariableField(
                    DependencyPropertyType,
                    dependencyPropertyName,
                    SyntaxFactory.MemberAccessExpression(
                        SyntaxKind.SimpleMemberAccessExpression,
                        SyntaxFactory.IdentifierName(dependencyPropertyKeyName),
                        SyntaxFactory.IdentifierName("DependencyProperty")));
            }
            // Every identifier field gets an "Identifies the <see cref=...> dependency property."
            // comment in front of it.
            declaration = declaration.WithModifiers(GeneratorUtilities.PublicStaticReadOnlyTokenList)
                .WithLeadingTrivia(
                    SyntaxFactory.Trivia(CreateSingleLineComment(
                        CreateLiteral("Identifies the "),
                        CreateSee(SyntaxFactory.NameMemberCref(SyntaxFactory.IdentifierName(newPropertyName))),
                        CreateLiteral(" dependency property.")
                    ))
                );
            // The blank line goes before the identifier field only when no key field precedes it,
            // so a key field and its public field stay adjacent.
            if (keyDecl == null)
                declaration = declaration.InsertLeadingTrivia(SyntaxFactory.CarriageReturnLineFeed);

            // GetValue returns object, so the getter casts it back to the exposed binding type.
            var getAccessor = SyntaxFactory.AccessorDeclaration(
                SyntaxKind.GetAccessorDeclaration,
                SyntaxFactory.Block(
                    SyntaxFactory.SingletonList<StatementSyntax>(
                        SyntaxFactory.ReturnStatement(
                            SyntaxFactory.CastExpression(bindingPropertyType,
                                SyntaxFactory.InvocationExpression(
                                    CreateThisOrBaseMemberAccess("GetValue", true))
                                    .WithArgumentList(
                                        ToArgumentList(
                                            SyntaxFactory.IdentifierName(dependencyPropertyName))))))));

            // Read-only properties must be set through the key; the setter picks the key or the
            // public field to match.
            var setAccessor = SyntaxFactory.AccessorDeclaration(
                SyntaxKind.SetAccessorDeclaration,
                SyntaxFactory.Block(
                    SyntaxFactory.SingletonList<StatementSyntax>(
                        SyntaxFactory.ExpressionStatement(
                            SyntaxFactory.InvocationExpression(
                                CreateThisOrBaseMemberAccess("SetValue", true))
                                    .WithArgumentList(
                                        ToArgumentList(
                                            SyntaxFactory.IdentifierName(isWriteable ? dependencyPropertyName : dependencyPropertyKeyName),
                                            SyntaxFactory.IdentifierName("value")))))));

            // The setter is always emitted, but it is private for read-only properties, so outside
            // code cannot change them.
            var accessorList = SyntaxFactory.List(new[] { getAccessor, isWriteable ? setAccessor : setAccessor.WithModifiers(GeneratorUtilities.PrivateTokenList) });

            var propSyntax = CreatePropertySyntax(symbol, propertyType, newPropertyName, accessorList, splitPropertyItem, splitPropertyDocComment);

            // The key field must come before the identifier field. Static field initializers run
            // in textual order, so the identifier's read of key.DependencyProperty would otherwise
            // see a null key.
            if (keyDecl != null) {
                members = members.Add(keyDecl);
            }
            members = members
                .Add(declaration)
                .Add(propSyntax);

            return new MemberDeclarationItem(newPropertyName, members);
        }

        /// <summary>
        /// Builds the statements that copy an inner property's current value into its dependency
        /// properties. A plain property yields one statement, named by the generator's mapped
        /// member name. A split property yields one statement per split item, in item order, with
        /// #if groups around consecutive items that share an equivalent compilation constant.
        /// </summary>
        StatementSyntax[] CreateSetCurrentValueStatement(IPropertySymbol innerProperty) {
            var splitProperties = Generator.GetSplitPropertyInfo(innerProperty, false);
            if (splitProperties.IsDefaultOrEmpty) {
                var innerPropertyIdentifier = ((SimpleNameSyntax)Generator.GetMemberName(innerProperty)).Identifier;
                var innerPropertyName = innerPropertyIdentifier.ValueText;
                return new[] { CreateSetCurrentValueStatement(innerProperty, innerPropertyName, null) };
            }
            var result = new StatementSyntax[splitProperties.Length];
            ExpressionSyntax groupIfDefExpression = null;
            for (int i = 0; i < splitProperties.Length; i++) {
                var splitPropertyItem = splitProperties[i];
                var newPropertyName = splitPropertyItem.Name;
                result[i] = CreateSetCurrentValueStatement(innerProperty, newPropertyName, splitPropertyItem);
                // Example: constants null, X, X, Y. Item 0 gets nothing and item 1 gets #if X.
                // Item 2 adds nothing. Item 3 puts #endif after item 2 and #if Y before item 3.
                // The final #endif is added after the loop.
                if (!AreEquivalent(groupIfDefExpression, splitPropertyItem.Info.CompilationConstant)) {
                    if (groupIfDefExpression != null)
                        result[i - 1] = result[i - 1].AddTrailingTrivia(CreateEndIfDirective());
                    if (splitPropertyItem.Info.CompilationConstant != null)
                        result[i] = result[i].AddLeadingTrivia(CreateIfDirective(splitPropertyItem.Info.CompilationConstant));
                    groupIfDefExpression = splitPropertyItem.Info.CompilationConstant;
                }
            }
            if (groupIfDefExpression != null)
                result.AddEndIf();
            return result;
        }

        /// <summary>
        /// Writeable properties are updated with SetCurrentValue on "&lt;name&gt;Property".
        /// Read-only ones must use SetValue with "&lt;name&gt;PropertyKey", because a read-only
        /// dependency property can only be set through its key.
        /// </summary>
        StatementSyntax CreateSetCurrentValueStatement(IPropertySymbol innerProperty, string newPropertyName, SplitPropertyItem splitPropertyItem) {
            string dependencyPropertyName = newPropertyName + "Property";
            string setValueMethodName = "SetCurrentValue";
            if (!Generator.NeedsPropertySetter(innerProperty, splitPropertyItem)) {
                dependencyPropertyName += "Key";
                setValueMethodName = "SetValue";
            }

            var objectAccessExpression = CreateThisOrBaseMemberAccess(ImplementationPropertyName, true);
            var propertyAccessExpression = SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, objectAccessExpression, SyntaxFactory.IdentifierName(innerProperty.Name));

            // The current value is read from the inner member and converted to the wrapper's type,
            // or produced by the split item's getter from the same inner object and member.
            var currentValueExpression = splitPropertyItem == null ? Generator.ConvertFromType(innerProperty.Type, propertyAccessExpression, innerProperty.ContainingType, innerProperty) : splitPropertyItem.Info.Getter(objectAccessExpression, propertyAccessExpression, splitPropertyItem);

            return SyntaxFactory.ExpressionStatement(
                SyntaxFactory.InvocationExpression(
                                CreateThisOrBaseMemberAccess(setValueMethodName, true))
                                .WithArgumentList(
                                    ToArgumentList(
                                        SyntaxFactory.IdentifierName(dependencyPropertyName),
                                        currentValueExpression)));
        }

        /// <summary>
        /// Creates the wrapper with this instance as its constructor argument, then calls its
        /// prop-changed impl with string.Empty. An empty name takes the null-or-empty branch, so
        /// every dependency property is seeded from the inner object before the wrapper is
        /// returned.
        /// </summary>
        protected override BlockSyntax GetCreateExternalObjectMethodBody(TypeSyntax wrapperType, INamedTypeSymbol symbol) {
            var creationExpression = SyntaxFactory.ObjectCreationExpression(wrapperType)
                .WithArgumentList(ToArgumentList(SyntaxFactory.ThisExpression()));
            return SyntaxFactory.Block(
                CreateSingleVariableLocal(Var, "w", creationExpression),
                SyntaxFactory.ExpressionStatement(SyntaxFactory.InvocationExpression(
                    SyntaxFactory.MemberAccessExpression(
                        SyntaxKind.SimpleMemberAccessExpression,
                        SyntaxFactory.IdentifierName("w"),
                        SyntaxFactory.IdentifierName(Implementation_PropChangedMethod)),
                    ToArgumentList(SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, String, SyntaxFactory.IdentifierName("Empty"))))),
                SyntaxFactory.ReturnStatement(
                    SyntaxFactory.IdentifierName("w"))
            );
        }

        /// <summary>
        /// Builds a per-property field name, for example "Width" gives
        /// "_flattenedWidthPropertyBeingSet".
        /// </summary>
        static string GetFlattenedPropertyBeingSetName(IPropertySymbol property) {
            return "_flattened" + property.Name + "PropertyBeingSet";
        }

        /// <summary>
        /// The name field and the SetInnerProperty helper are added only to classes whose base is
        /// not a generated type. Derived generated types reach them through inheritance, which is
        /// why the helper is generic over T unless the class is sealed.
        /// </summary>
        protected override void InitializeTypeDefinition(INamedTypeSymbol symbol, TypeDefinition definition) {
            base.InitializeTypeDefinition(symbol, definition);

            // Only add hidden property and SetInnerProperty methods in root generated types
            switch (symbol.TypeKind) {
                // Interfaces and structs get only the base initialization, and never the field or
                // helper.
                case TypeKind.Interface:
                case TypeKind.Struct:
                    return;
            }

            var extendedType = Generator.GetBaseTypeInfo(symbol);

            if (extendedType == null) {
                var innerPropertyField = CreateSingleVariableField(GeneratorUtilities.String, InnerPropertyNameField, null)
                        .WithModifiers(GeneratorUtilities.PrivateTokenList);
                definition.Fields.Add(new MemberDeclarationItem(InnerPropertyNameField, innerPropertyField));
                TypeSyntax sealedTypeName = null;
                // A sealed class cannot have generated subclasses, so the helper takes the sealed
                // type itself instead of a constrained T.
                if (symbol.IsSealed)
                    sealedTypeName = Generator.QualifiedRenameVisitor.Visit(symbol);
                AddSetInnerPropertyMethod(definition, sealedTypeName);
            }
        }

        /// <summary>
        /// A property becomes a dependency property only when it is an instance, non-indexer,
        /// non-explicit-interface member of a type that is neither a struct nor an interface, and
        /// the attribute info also selects it. Every other case returns false.
        /// </summary>
        protected bool IsDependencyProperty(IPropertySymbol symbol) {
            if (symbol.IsStatic || symbol.IsIndexer)
                return false;

            if (IsExplicitInterfaceImplementation(symbol))
                return false;

            switch (symbol.ContainingType.TypeKind) {
                case TypeKind.Struct:
                case TypeKind.Interface:
                    break;
                default:
                    if (Generator.AttributeInfo.ShouldBeDependencyProperty(symbol))
                        return true;
                    break;
            }

            return false;
        }

        /// <summary>
        /// Every dependency property also counts as needing flatten sync helpers, in addition to
        /// whatever the base rule selects.
        /// </summary>
        protected internal override bool NeedsSyncFlattenHelperMethods(IPropertySymbol property) {
            return base.NeedsSyncFlattenHelperMethods(property) || this.IsDependencyProperty(property);
        }
    }
}
