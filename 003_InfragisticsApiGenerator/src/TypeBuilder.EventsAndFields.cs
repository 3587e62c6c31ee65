/*
 * Turns Roslyn event and field symbols of a wrapped API into generated wrapper members, and builds
 * partial types that let wrapped objects act as external widget objects. CreateEventItem rejects
 * events it cannot map by logging an error and returning null. Otherwise it returns one
 * MemberDeclarationItem holding a private backing delegate field, an optional private bridge
 * method, the raising method, an optional weak-handler field and the event itself. The bridge
 * method is what the event accessors wire to the wrapped event: it converts the wrapped arguments
 * and calls the raising method, which invokes the backing field. CreateFieldItem maps const fields
 * to converted const fields and all other fields to properties.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System;
using System.Collections.Immutable;
using System.Collections.Generic;
using System.Linq;
using Microsoft.CodeAnalysis.Text;
using System.Reflection;


namespace Infragistics.ApiGenerator
{
    internal partial class TypeBuilder : TypeBuilderBase
    {
        /// <summary>
        /// Returns null after logging for static events, non-void delegates and delegates without
        /// exactly two parameters; callers must handle that null. Interface events become a bare
        /// event field, while class and struct events get the full set of generated members.
        /// </summary>
        protected internal virtual MemberDeclarationItem CreateEventItem( IEventSymbol symbol )
        {
            if ( symbol.IsStatic )
            {
                Generator.LogError(symbol, "Static events are not currently supported.");
                return null;
            }

            // The event type is cast to a named type so that its delegate Invoke method can be
            // read; that method's signature drives all later argument handling.
            var delegateInfo = ((INamedTypeSymbol)symbol.Type).DelegateInvokeMethod;
            if (!delegateInfo.ReturnsVoid)
            {
                Generator.LogError(symbol, "Events with non-void return parameters are not currently supported.");
                return null;
            }
            // Exactly two parameters are required because later code reads Parameters[1] as the
            // event-args argument and builds a (sender, args) bridge method.
            if (delegateInfo.Parameters.Count() != 2)
            {
                Generator.LogError(symbol, "Only events 2 parameters are not currently supported.");
                return null;
            }


            // The renamed, qualified delegate type is used for the backing field and the event
            // declaration, so subscribers see wrapper types rather than wrapped ones.
            var qualifiedName = Generator.QualifiedRenameVisitor.Visit(symbol.Type);

            var actualSymbol = ApiGenerator.GetActualMemberSymbol(symbol);
            var eventName = (Generator.GetMemberName(actualSymbol)).Identifier.ValueText;

            // Interface members only need a declaration, so this path adds no backing field,
            // raising method or accessors.
            if (symbol.ContainingType.TypeKind == TypeKind.Interface)
            {
                var eventField = SyntaxFactory.EventFieldDeclaration(SyntaxFactory.VariableDeclaration(qualifiedName, SyntaxFactory.SingletonSeparatedList(SyntaxFactory.VariableDeclarator(eventName))));
                eventField = Generator.WithDocumentCommentAndAttributes(symbol, eventField);
                return new MemberDeclarationItem(eventName, eventField);
            }

            var memberDeclarationList = SyntaxFactory.List<MemberDeclarationSyntax>();

            // Explicit interface implementations of the event decide whether the raising method
            // becomes private and gets an interface-prefixed name.
            var implementingEvents = symbol.GetExplicitInterfaceImplementations();
            var isINPCEvent = Generator.IsINPCEvent(symbol);
            var isInSealedType = symbol.ContainingType.TypeKind == TypeKind.Class && symbol.ContainingType.IsSealed;
            // INPC events are excluded, so a PropertyChanged implementation keeps an overridable
            // or protected raising method.
            var isSealedImplementation = implementingEvents.Any() && !isINPCEvent;
            // Private wins over the other two: an explicit, non-INPC implementation gets a private
            // raiser even in a sealed class. A sealed class gets protected, because virtual is not
            // allowed there, and every other type gets protected virtual.
            var accessModifier =
                isSealedImplementation ? GeneratorUtilities.PrivateTokenList
                : isInSealedType ? GeneratorUtilities.ProtectedTokenList
                : GeneratorUtilities.ProtectedVirtualTokenList;

            // For an event Click whose member name stays Click, the field is _click. When the
            // actual symbol differs and lives in IFoo, it is _IFoo_click, which keeps the backing
            // fields of same-named events from different interfaces apart.
            var onEventMemberName = actualSymbol == symbol
                ? new[] { "_", eventName.ToFirstCharLower() }.Join("")
                : new[] { "_", actualSymbol.ContainingType.Name, "_", eventName.ToFirstCharLower() }.Join("");
            // This bridge method name uses the actual symbol's own name, so an unrenamed Click
            // gives OnClick. It can share that name with the raising method, because the bridge
            // takes two parameters and the raiser takes one.
            var internalOnEventName = actualSymbol == symbol
                ? new[] { "On", actualSymbol.Name }.Join("")
                : new[] { "On", actualSymbol.ContainingType.Name, actualSymbol.Name }.Join("");

            const string parameterName = "e";

            // A sealed implementation inserts the first implemented event's containing type name,
            // so Click implementing an event of IFoo gives OnIFooClick.
            var onEventName = isSealedImplementation
                ? new[] { "On", implementingEvents.First().ContainingType.Name, eventName }.Join("")
                : new[] { "On", eventName }.Join("");

            // The second delegate parameter's renamed type becomes the raising method's parameter
            // type for non-INPC events.
            var argType = Generator.QualifiedRenameVisitor.Visit(delegateInfo.Parameters[1].Type) as TypeSyntax;

            memberDeclarationList = memberDeclarationList.Add(GeneratorUtilities.CreateSingleVariableField(qualifiedName, onEventMemberName).WithModifiers(GeneratorUtilities.PrivateTokenList));


            // INPC events get no bridge method; the accessors are passed no event name for them
            // further down.
            if (!isINPCEvent)
            {
                // The bridge method's parameters copy the delegate's parameter names, with
                // unrenamed qualified types, so it matches the wrapped delegate's signature.
                var internalOnEventParamList = SyntaxFactory.ParameterList();
                foreach (var p in delegateInfo.Parameters)
                    internalOnEventParamList = internalOnEventParamList.AddParameters(GeneratorUtilities.ToParameter(p.Name, SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(p.Type)));


                // Only the second (args) parameter is converted to the wrapper type; the sender is
                // not forwarded to the raising method.
                var paramSymbol = delegateInfo.Parameters[1];
                var argValue = Generator.ConvertFromType(paramSymbol.Type, SyntaxFactory.IdentifierName(paramSymbol.Name),
                    symbol.ContainingType, paramSymbol);

                BlockSyntax internalOnEventBody;
                if (NeedCopyInternalBaseClassInfoMethod(paramSymbol.Type as INamedTypeSymbol))
                {
                    // The temporary local's name is chosen against the set of parameter names,
                    // based on temp, so it does not shadow a parameter.
                    string tempVariableName = GetTempLocalVariable(new HashSet<string>(delegateInfo.Parameters.Select(p => p.Name).ToArray()), "temp");


                    // The converted args are filled from the original argument, passed to the
                    // raising method, and then copied back to the original argument. This lets
                    // changes made by wrapper handlers reach the wrapped event's args.
                    internalOnEventBody = SyntaxFactory.Block(
                        GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, tempVariableName, argValue),
                        SyntaxFactory.ExpressionStatement(SyntaxFactory.InvocationExpression(SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, SyntaxFactory.IdentifierName(tempVariableName), SyntaxFactory.IdentifierName(CopyFromInternalBaseClassInfoMethodName)), SyntaxFactory.IdentifierName(paramSymbol.Name).ToArgumentList())),
                        GeneratorUtilities.CreateThisOrBaseMethodInvocation(onEventName, true, SyntaxFactory.IdentifierName(tempVariableName).ToArgumentList()),
                        SyntaxFactory.ExpressionStatement(SyntaxFactory.InvocationExpression(SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, SyntaxFactory.IdentifierName(tempVariableName), SyntaxFactory.IdentifierName(CopyToInternalBaseClassInfoMethodName)), SyntaxFactory.IdentifierName(paramSymbol.Name).ToArgumentList()))
                    );

                }
                else
                {
                    // When nothing needs copying, the converted argument is passed straight to the
                    // raising method.
                    internalOnEventBody = SyntaxFactory.Block(GeneratorUtilities.CreateThisOrBaseMethodInvocation(onEventName, true, SyntaxFactory.ArgumentList(SyntaxFactory.SeparatedList<ArgumentSyntax>().Add(SyntaxFactory.Argument(argValue)))));
                }

                var onEventInternalMethod = SyntaxFactory.MethodDeclaration(
                    GeneratorUtilities.Void, internalOnEventName)
                    .WithModifiers(GeneratorUtilities.PrivateTokenList)
                    .WithParameterList(internalOnEventParamList)
                    .WithBody(internalOnEventBody);

                memberDeclarationList = memberDeclarationList.Add(onEventInternalMethod);
            }

            // INPC raisers take a property name string and build the PropertyChangedEventArgs
            // themselves; other raisers take the converted args as e.
            var argString = isINPCEvent ? "propertyName" : parameterName;
            var argStringDescription = isINPCEvent ? "The name of the property that was changed" : "The data for this event.";
            var argValueSyntax = isINPCEvent ? SyntaxFactory.ObjectCreationExpression(GeneratorUtilities.PropertyChangedEventArgs).WithArgumentList(SyntaxFactory.IdentifierName("propertyName").ToArgumentList()) as ExpressionSyntax : SyntaxFactory.IdentifierName(argString);

            var methodParamList = isINPCEvent ? "propertyName".ToParameterList(GeneratorUtilities.String) : argString.ToParameterList(argType);
            var body = CreateOnEventMethodBody(symbol, onEventMemberName, argType, argValueSyntax, "handler");

            var onEventMethod = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, onEventName)
                .WithModifiers(accessModifier)
                .WithParameterList(methodParamList)
                .WithBody(body);

            // Private sealed implementations get no XML doc comment; the others describe the e or
            // propertyName parameter.
            if (!isSealedImplementation)
                onEventMethod = onEventMethod.WithLeadingTrivia(SyntaxFactory.Trivia(DocumentCommentUtilities.CreateSingleLineComment(
                    DocumentCommentUtilities.CreateLiteral("Used to invoke the "),
                    DocumentCommentUtilities.CreateSee(SyntaxFactory.NameMemberCref(SyntaxFactory.IdentifierName(eventName))),
                    DocumentCommentUtilities.CreateLiteral(" event."))
                        .AddParam(argString, DocumentCommentUtilities.CreateLiteral(argStringDescription))
                        .AddSeeAlso(SyntaxFactory.NameMemberCref(argType)).AddSeeAlso(SyntaxFactory.NameMemberCref(SyntaxFactory.IdentifierName(eventName)))
                    ));

            memberDeclarationList = memberDeclarationList.Add(onEventMethod);

            

            // declaringType stays null unless the event implements a member of another type; the
            // accessor builder receives it either way.
            TypeSyntax declaringType = null;
            if (actualSymbol != symbol)
            {
                declaringType = SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(actualSymbol.ContainingType);
            }

            var changedViewModelWrapper = GetOnEventChangedViewModelMethodName(symbol);
            TypeBuilderBase.CreateInternalEventCallback internalEventCallback = null;
            // The weak handler path only applies to non-INPC events whose containing type asks for
            // it; otherwise the callback stays null.
            if (ShouldUseWeakEventHandler(symbol.ContainingType) && !isINPCEvent)
            {
                var weakDelegateType = GeneratorUtilities.CreateWeakEventHandler(
                    Generator.QualifiedRenameVisitor.Visit(symbol.ContainingType),
                    SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(actualSymbol.ContainingType),
                    SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(delegateInfo.Parameters[1].Type)
                );

                // The weak-handler field name derives from the backing field name, for example
                // _clickWeak.
                var weakHandlerFieldName = onEventMemberName + "Weak";
                var weakMemberDeclaration = GeneratorUtilities.CreateSingleVariableField(weakDelegateType, weakHandlerFieldName).WithModifiers(GeneratorUtilities.PrivateTokenList);
                memberDeclarationList = memberDeclarationList.Add(weakMemberDeclaration);

                internalEventCallback = (isAdd, eventExpression, eventSource) =>
                {
                    // On remove, the weak handler is detached and its field cleared, so a later
                    // add creates a fresh handler.
                    if (!isAdd)
                    {
                        return SyntaxFactory.Block(
                            SyntaxFactory.ExpressionStatement(GeneratorUtilities.CreateMethodInvocation("Detach", SyntaxFactory.IdentifierName(weakHandlerFieldName))),
                            SyntaxFactory.ExpressionStatement(GeneratorUtilities.Assign(SyntaxFactory.IdentifierName(weakHandlerFieldName), GeneratorUtilities.Null)));
                    }

                    // The weak handler is built from this, the implementation member, a lambda
                    // that calls the bridge method, and a lambda that unsubscribes the handler's
                    // OnEvent from the actual event by name.
                    var weakHandlerCreation = SyntaxFactory.ObjectCreationExpression(weakDelegateType)
                        .WithArgumentList(GeneratorUtilities.ToArgumentList(new ExpressionSyntax[]
                        {
                            SyntaxFactory.ThisExpression(),
                            GeneratorUtilities.CreateThisOrBaseMemberAccess(GetImplementationMember(symbol.ContainingType, symbol.ContainingType), true),
                            SyntaxFactory.ParenthesizedLambdaExpression(
                                GeneratorUtilities.ToParameterList(new[] { "i", "o", "e" }),
                                GeneratorUtilities.CreateMethodInvocation(internalOnEventName, SyntaxFactory.IdentifierName("i"), SyntaxFactory.IdentifierName("o"), SyntaxFactory.IdentifierName("e"))),
                            SyntaxFactory.ParenthesizedLambdaExpression(
                                GeneratorUtilities.ToParameterList(new[] { "i", "v" }),
                                SyntaxFactory.AssignmentExpression(SyntaxKind.SubtractAssignmentExpression,
                                    GeneratorUtilities.CreateSimpleMemberAccess(SyntaxFactory.IdentifierName("v"), actualSymbol.Name),
                                    GeneratorUtilities.CreateSimpleMemberAccess(SyntaxFactory.IdentifierName("i"), "OnEvent")))
                        }));

                    // The add path stores the new weak handler and then subscribes its OnEvent to
                    // the given event expression.
                    return SyntaxFactory.Block(
                        SyntaxFactory.ExpressionStatement(GeneratorUtilities.Assign(SyntaxFactory.IdentifierName(weakHandlerFieldName), weakHandlerCreation)),
                        SyntaxFactory.ExpressionStatement(SyntaxFactory.AssignmentExpression(SyntaxKind.AddAssignmentExpression, eventExpression, GeneratorUtilities.CreateSimpleMemberAccess(SyntaxFactory.IdentifierName(weakHandlerFieldName), "OnEvent"))));
                };
            }



            // The accessors wire the bridge method and the backing field to the implementation
            // member, using the weak callback when one was built.
            var eventDeclaration =
                SyntaxFactory.EventDeclaration(qualifiedName, eventName)
                .WithAccessorList(CreateEventAccessors(isINPCEvent ? null : actualSymbol.Name, internalOnEventName, onEventMemberName, qualifiedName, GetImplementationMember(symbol.ContainingType, symbol.ContainingType), declaringType, false, changedViewModelWrapper, internalEventCallback));

            // When the actual symbol differs, the event becomes an explicit implementation with no
            // modifiers. Its item name becomes the qualified interface name plus the member name,
            // without the global alias.
            if (symbol != actualSymbol)
            {
                eventDeclaration = eventDeclaration.WithExplicitInterfaceSpecifier(SyntaxFactory.ExplicitInterfaceSpecifier((NameSyntax)Generator.QualifiedRenameVisitor.Visit(actualSymbol.ContainingType)));
                eventName = GeneratorUtilities.RemoveGlobalAliasQualifier(Generator.QualifiedRenameVisitor.Visit(actualSymbol.ContainingType)) + "." + Generator.GetMemberName(actualSymbol);
            }
            else
            {
                eventDeclaration = eventDeclaration.WithModifiers(GeneratorUtilities.PublicTokenList);
            }

            eventDeclaration = Generator.WithDocumentCommentAndAttributes(symbol, eventDeclaration);
            // Leading trivia is held back while attributes are added and then put back in front,
            // so the doc comment stays ahead of the new attributes.
            var leadingTrivia = eventDeclaration.GetLeadingTrivia();
            eventDeclaration = eventDeclaration.WithLeadingTrivia(SyntaxTriviaList.Empty);
            eventDeclaration = AddAdditionalAttributes(symbol, eventName, eventDeclaration);
            eventDeclaration = eventDeclaration.InsertLeadingTrivia(leadingTrivia);
            eventDeclaration = AddMemberDescription(symbol, eventName, eventDeclaration);
            memberDeclarationList = memberDeclarationList.Add(eventDeclaration);
            // The item's name is the possibly qualified event name, and its list keeps the order
            // field, bridge, raiser, weak field, event.
            return new MemberDeclarationItem(eventName, memberDeclarationList);
        }

        /// <summary>
        /// Builds the lambda (o) =&gt; new NewType((OldType)o), which wraps an untyped object in a
        /// new wrapper instance.
        /// </summary>
        internal virtual ParenthesizedLambdaExpressionSyntax CreateExternalObjectFactoryExpression(TypeSyntax oldType, TypeSyntax newType, INamedTypeSymbol symbol)
        {
            return SyntaxFactory.ParenthesizedLambdaExpression(
                SyntaxFactory.ObjectCreationExpression(newType)
                    .WithArgumentList(SyntaxFactory.CastExpression(oldType, SyntaxFactory.IdentifierName("o")).ToArgumentList()))
                .WithParameterList(new[] { "o" }.ToParameterList());
        }
        /// <summary>
        /// Only structs, and classes for which no base type info is found, get a partial
        /// declaration that adds the external-object interface and its implementation. Classes with
        /// base info and all other type kinds yield null.
        /// </summary>
        internal TypeDeclarationSyntax CreateExternalWidgetPartialType(INamedTypeSymbol symbol)
        {
            switch (symbol.TypeKind)
            {
                case TypeKind.Class:
                    var baseInfo = Generator.GetBaseTypeInfo(symbol);
                    if (baseInfo == null)
                    {
                        return SyntaxFactory.ClassDeclaration(Generator.GetTypeInfo(symbol, false).Name)
                            .WithModifiers(GeneratorUtilities.PartialTokenList)
                            .AddBaseListTypes(SyntaxFactory.SimpleBaseType(GetIWidgetExternalObjectType(IsXamarinFormsBuilder)))
                            .WithTypeParameterList(GetPublicTypeParameterList(symbol))
                            .AddMembers(CreateIWidgetExternalObjectImpl(symbol, IsXamarinFormsBuilder));
                    }
                    break;
                case TypeKind.Struct:
                    return SyntaxFactory.StructDeclaration(Generator.GetTypeInfo(symbol, false).Name)
                        .WithModifiers(GeneratorUtilities.PartialTokenList)
                        .AddBaseListTypes(SyntaxFactory.SimpleBaseType(GetIWidgetExternalObjectType(IsXamarinFormsBuilder)))
                        .WithTypeParameterList(GetPublicTypeParameterList(symbol))
                        .AddMembers(CreateIWidgetExternalObjectImpl(symbol, IsXamarinFormsBuilder));

            }
            return null;
        }
        /// <summary>
        /// isProperty tells the caller whether the field was turned into a property (true) or kept
        /// as a const field (false).
        /// </summary>
        protected internal virtual MemberDeclarationItem CreateFieldItem(IFieldSymbol symbol, out bool isProperty)
        {
            var name = Generator.GetMemberName(symbol).Identifier.ValueText;

            var members = SyntaxFactory.List<MemberDeclarationSyntax>();

            MemberDeclarationSyntax varDeclaration;

            if (symbol.IsConst)
            {
                isProperty = false;

                var valueType = Generator.QualifiedRenameVisitor.Visit(symbol.Type);
                // The const value refers to the wrapped type's constant, for example
                // WrappedType.Name, and is then converted to the wrapper's type.
                ExpressionSyntax memberAccessExpression = SyntaxFactory.MemberAccessExpression(
                    SyntaxKind.SimpleMemberAccessExpression,
                    SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(symbol.ContainingType),
                    SyntaxFactory.IdentifierName(symbol.Name));
                memberAccessExpression = Generator.ConvertFromType(symbol.Type, memberAccessExpression, symbol.ContainingType, symbol);
                varDeclaration = GeneratorUtilities.CreateSingleVariableField(valueType, name, memberAccessExpression)
                    .WithModifiers(GeneratorUtilities.PublicTokenList.Add(SyntaxFactory.Token(SyntaxKind.ConstKeyword)));

                varDeclaration = Generator.WithDocumentCommentAndAttributes(symbol, varDeclaration);
            }
            else
            {
                isProperty = true;
                // Change-notification handling is requested only for writable fields; readonly
                // fields get none.
                var addRemoveEvents = !symbol.IsReadOnly;
                var generatorType = IGTypeSymbol.FromType(symbol.Type, this.Generator);
                // Property accessor creation may add supporting members to members through the ref
                // argument, so those come before the property itself.
                var accessorList = CreatePropertyAccessors(symbol, generatorType, addRemoveEvents, ref members);
                varDeclaration = CreatePropertySyntax(symbol, generatorType, name, accessorList);
            }
            // Whichever path ran, the field or property declaration is added last to the member
            // list.
            members = members.Add(varDeclaration);

            return new MemberDeclarationItem(name, members);
        }
    }
}
