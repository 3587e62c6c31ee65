/*
 * Generates Roslyn syntax for Xamarin.Forms wrapper types built over the API's classes. It
 * overrides the base TypeBuilder hooks for classes, constructors, events, methods, properties and
 * collection types, and defers to the base builder wherever IsXamarinFormsWrapperType says no. A
 * wrapper class gets an Implementation property that forwards its methods and events, an
 * InitializeImplementation method that moves event subscriptions from the old implementation to
 * the new one, and, on the base-most wrapper, a ConcreteObject slot with mediator creation.
 * Properties become BindableProperty fields with CLR accessors over GetValue/SetValue. CreateTypes
 * also emits an internal I<Name>Implementation interface listing the same members that
 * GetImplementationMembers selects, so the forwarders and the interface stay in step.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.IO.Compression;
using System.Linq;
using System.Xml.XPath;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using Microsoft.CodeAnalysis.Text;
using Microsoft.Build.Utilities;
using SF = Microsoft.CodeAnalysis.CSharp.SyntaxFactory;

namespace Infragistics.ApiGenerator
{
	/// <summary>
	/// Most overrides first ask IsXamarinFormsWrapperType about the symbol or its containing type
	/// and hand anything else to the base TypeBuilder, so only wrapper types get the Xamarin.Forms
	/// shape built here.
	/// </summary>
	internal class XamarinFormsTypeBuilder : TypeBuilder
	{
		/// <summary>
		/// Names of members emitted into generated classes; generated code also calls these members
		/// by the same strings, so a constant names both a declaration and the generated callers
		/// that use it.
		/// </summary>
		const string OnCreatedMethodName = "OnCreated";
		const string ImplementationField = "_implementation";
		const string ImplementationProperty = "Implementation";
		internal const string InitializeImplementationMethod = "InitializeImplementation";
		internal const string ConcreteObjectPropertyName = "ConcreteObject";
		const string CreateXfMediatorMethodName = "CreateXfMediator";
		private const string CreateNativeObject = "CreateNativeObject";

		/// <summary>
		/// Fully qualified Xamarin.Forms.BindableProperty.Create, spelled out so generated field
		/// initializers compile without a using directive for Xamarin.Forms; CreatePropertyItem
		/// uses it for properties that need a public setter.
		/// </summary>
		private static readonly MemberAccessExpressionSyntax BindablePropertyCreateMethod = SF.MemberAccessExpression(
			SyntaxKind.SimpleMemberAccessExpression,
			SF.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
				SF.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, SF.IdentifierName("Xamarin"), SF.IdentifierName("Forms")),
				SF.IdentifierName("BindableProperty")),
			SF.IdentifierName("Create"));

		/// <summary>
		/// CreateReadOnly counterpart, which yields a BindablePropertyKey; CreatePropertyItem uses
		/// it when NeedsPropertySetter is false and exposes the public BindableProperty through
		/// that key.
		/// </summary>
		private static readonly MemberAccessExpressionSyntax BindablePropertyCreateReadOnlyMethod = SF.MemberAccessExpression(
			SyntaxKind.SimpleMemberAccessExpression,
			SF.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
				SF.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, SF.IdentifierName("Xamarin"), SF.IdentifierName("Forms")),
				SF.IdentifierName("BindableProperty")),
			SF.IdentifierName("CreateReadOnly"));

		/// <summary>
		/// Types of the generated static XxxProperty and XxxPropertyKey fields, fully qualified
		/// like the Create calls above.
		/// </summary>
		private static readonly TypeSyntax _DependencyPropertyType = SF.QualifiedName(
			SF.QualifiedName(SF.IdentifierName("Xamarin"), SF.IdentifierName("Forms")),
			SF.IdentifierName("BindableProperty"));

		private static readonly TypeSyntax _DependencyPropertyKeyType = SF.QualifiedName(
			SF.QualifiedName(SF.IdentifierName("Xamarin"), SF.IdentifierName("Forms")),
			SF.IdentifierName("BindablePropertyKey"));

        private static readonly TypeSyntax BindablePropertiesType = SF.ParseName("Infragistics.XamarinForms.Controls.BindableFontProperties", consumeFullText: true);
		/// <summary>
		/// Converter type named in the generated ToPixelUnits and FromPixelUnits calls when
		/// GetPropertyAccessorExpressions decides a value needs pixel conversion.
		/// </summary>
		internal static readonly TypeSyntax PlatformAPIConverterType = SF.ParseName("Infragistics.XamarinForms.Controls.XFAPIConverter", consumeFullText: true);

		public XamarinFormsTypeBuilder(XamarinFormsApiGenerator generator)
			: base(generator)
		{ }

		/// <summary>
		/// Builds the public partial class for a wrapper symbol in stages: modifiers and base list,
		/// an optional renderer attribute, per-hierarchy members on the base-most wrapper, the
		/// Implementation plumbing when the class has implementation members, and a static
		/// registration entry point for main widgets. The order of adds does not fix member order,
		/// since members are kept as named items.
		/// </summary>
		protected override ClassDefinition CreateClassDefinition(INamedTypeSymbol symbol)
		{
			if (!IsXamarinFormsWrapperType(symbol))
				return base.CreateClassDefinition(symbol);

			// A null base info means no ancestor is wrapped, so this class is the base-most
			// wrapper; only that class receives _concreteObject, ConcreteObject, the mediator
			// creation members and, unless separated, the IWidgetExternalObject implementation.
			var baseInfo = this.Generator.GetBaseTypeInfo(symbol);
			var isBaseMostWrapper = baseInfo == null;

			var info = this.Generator.GetTypeInfo(symbol);

			// Abstract takes precedence over sealing: an abstract symbol gets public abstract
			// partial even if ShouldSealGeneratedType would agree to seal; otherwise the result is
			// sealed or plain public partial.
			var tokens = symbol.IsAbstract
				? GeneratorUtilities.PublicAbstractPartialTokenList
				: ShouldSealGeneratedType(symbol)
					? GeneratorUtilities.PublicSealedPartialTokenList
					: GeneratorUtilities.PublicPartialTokenList;

			var declaration = SF.ClassDeclaration(info.Name)
				.WithTypeParameterList(GetPublicTypeParameterList(symbol))
				.WithConstraintClauses(GetPublicTypeConstraintClausesList(symbol))
				.WithModifiers(tokens);

			// Concrete wrapper widget elements are tied to their renderer by name: a class
			// generated as Foo gets the RenderWithAttributeType attribute with
			// typeof(FooRenderer), so the renderer builder must emit a class with exactly that
			// name.
			if (NeedsRendererClass(symbol))
			{
				declaration = declaration
					.WithAttributeLists(
						SF.SingletonList<AttributeListSyntax>(
							SF.AttributeList(
								SF.SingletonSeparatedList<AttributeSyntax>(
									SF.Attribute(
										XamarinRendererTypeBuilder.RenderWithAttributeType,
										SF.AttributeArgumentList(
											SF.SingletonSeparatedList<AttributeArgumentSyntax>(
												SF.AttributeArgument(
													SF.TypeOfExpression(SF.IdentifierName(info.Name + "Renderer"))))))))));
			}

			// A base list is written only when a wrapped ancestor exists or the symbol is an
			// event-args class; the symbol's own base type, renamed by QualifiedRenameVisitor,
			// becomes the single base.
			if (baseInfo != null || GeneratorUtilities.IsEventArgsClass(symbol))
			{
				declaration = declaration.WithBaseList(

					GeneratorUtilities.ToBaseList(
						this.Generator.QualifiedRenameVisitor.Visit(symbol.BaseType) ));
			}

			var definition = new ClassDefinition(declaration);

			// IWidgetExternalObject goes on the base-most wrapper only and is skipped when the
			// generator emits that implementation separately; its InternalObject member comes from
			// CreateIWidgetExternalObjectImpl.
			if (isBaseMostWrapper && (!this.Generator.ShouldSeparateIWidgetExternalImplementation))
			{
				definition.AddBaseType(SF.SimpleBaseType(GetIWidgetExternalObjectType(IsXamarinFormsBuilder)));

				definition.Properties.Add(
					new MemberDeclarationItem("IWidgetExternalObject.InternalObject",
						SF.List<MemberDeclarationSyntax>(
							this.CreateIWidgetExternalObjectImpl(symbol, isXamarinForms: IsXamarinFormsBuilder)), null));
			}

			// The partial CreateNativeObject hook takes the native object by ref, so hand-written
			// partial code can supply one before the factory default is used.
			if (isBaseMostWrapper && this.OwnsMediator(symbol))
			{
				definition.Methods.Add(new MemberDeclarationItem(CreateNativeObject,
					GeneratorUtilities.CreatePartialMethod(CreateNativeObject, false)
						.WithParameterList(GeneratorUtilities.ToParameterList(
							GeneratorUtilities.ToParameter("native", GeneratorUtilities.Object)
								.WithModifiers(GeneratorUtilities.RefTokenList))), null));

				var concreteObject = GeneratorUtilities.CreateThisOrBaseMemberAccess(
					ConcreteObjectPropertyName, createBase: true);

				// Generated body: when ConcreteObject is null it declares native = null, lets
				// CreateNativeObject(ref native) fill it, falls back to the factory's
				// NativeFromXf(this, null) if native is still null, asks the factory's
				// CreateXfMediator(native) for a mediator and calls SetSource(this) on it. When
				// ConcreteObject is already set, the method does nothing.
				var createXfMediatorMethod = SF.MethodDeclaration(GeneratorUtilities.Void, CreateXfMediatorMethodName)
					.WithModifiers(GeneratorUtilities.PrivateTokenList)
					.WithBody(
						SF.Block(
							SF.IfStatement(
								GeneratorUtilities.EqualsNull(isEqualsOperator: true, expression: concreteObject),
								SF.Block(
									GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Object, "native", GeneratorUtilities.Null),

									GeneratorUtilities.CreateThisOrBaseMethodInvocation(CreateNativeObject, createBase: true,
										argumentList: SF.ArgumentList(SF.SingletonSeparatedList(
											SF.Argument(SF.IdentifierName("native")).WithRefOrOutKeyword(GeneratorUtilities.RefToken)))),

									SF.IfStatement(
										GeneratorUtilities.EqualsNull(true, SF.IdentifierName("native")),
										SF.ExpressionStatement(
											GeneratorUtilities.Assign(
												SF.IdentifierName("native"),
												SF.InvocationExpression(
													SF.MemberAccessExpression(
														SyntaxKind.SimpleMemberAccessExpression,
														PclTypeBuilder.GetExternalObjectFactoryExpression(this.Generator),
														SF.IdentifierName("NativeFromXf")))
													.WithArgumentList(GeneratorUtilities.ToArgumentList(
														SF.ThisExpression(),
														GeneratorUtilities.Null))))),

									GeneratorUtilities.CreateSingleVariableLocal(GeneratorUtilities.Var, "mediator",
										SF.InvocationExpression(SF.MemberAccessExpression(
											SyntaxKind.SimpleMemberAccessExpression,
											PclTypeBuilder.GetExternalObjectFactoryExpression(this.Generator),
											SF.IdentifierName(CreateXfMediatorMethodName)))
											.WithArgumentList(GeneratorUtilities.ToArgumentList(
												SF.IdentifierName("native")))),

									SF.ExpressionStatement(
										GeneratorUtilities.CreateMethodInvocation("SetSource",
											SF.IdentifierName("mediator"),
											SF.ThisExpression()))))));

				definition.Methods.Add(new MemberDeclarationItem(CreateXfMediatorMethodName, createXfMediatorMethod));
			}

			// Partial OnCreated hook; the constructor produced by CreateConstructor calls it as
			// its only statement, so hand-written partial code can run construction logic.
			definition.Methods.Add(new MemberDeclarationItem(OnCreatedMethodName,
				GeneratorUtilities.CreatePartialMethod(OnCreatedMethodName, false)));

			// Implementation members are the instance events and ordinary methods that
			// IsImplementationMember accepts; a class without any gets no Implementation property,
			// field or InitializeImplementation.
			if (this.GetImplementationMembers(symbol).Any())
			{
				// implSymbol is the nearest ancestor that has implementation members. When it is
				// null, this class is the root of the implementation chain and holds the
				// _implementation field; otherwise it reuses the ancestor's storage and only
				// narrows the type.
				var implSymbol = this.GetBaseImplementationSymbol(symbol);
				var implInterfaceName = this.GetImplementationInterfaceName(symbol);

				if (implSymbol == null)
				{
					var implField = GeneratorUtilities.CreateSingleVariableField(SF.IdentifierName(implInterfaceName),
							ImplementationField, initializer: null)
						.WithModifiers(GeneratorUtilities.PrivateTokenList);

					definition.Fields.Add(new MemberDeclarationItem(ImplementationField, implField));
				}

				var implProperty = SF.PropertyDeclaration(
					SF.IdentifierName(implInterfaceName), ImplementationProperty);

				// A root class returns the field directly; a derived class casts the
				// Implementation access to its own I<Name>Implementation so members declared in
				// that interface can be called, e.g. a derived Bar yields an IBarImplementation.
				ExpressionSyntax implementationProperyRef;
				if (implSymbol != null)
					implementationProperyRef = SF.CastExpression(SF.IdentifierName(implInterfaceName), GeneratorUtilities.CreateThisOrBaseMemberAccess(ImplementationProperty, createBase: false));
				else
					implementationProperyRef = SF.IdentifierName(ImplementationField);

				var implGetBody = new List<StatementSyntax>();

				// Lazy creation lives only in a root getter whose type owns the mediator: reading
				// Implementation while _implementation is null runs CreateXfMediator first, then
				// returns the field.
				if (implSymbol == null && this.OwnsMediator(symbol))
				{
					implGetBody.Add(
						SF.IfStatement(
							GeneratorUtilities.EqualsNull(isEqualsOperator: true, expression: SF.IdentifierName(ImplementationField)),
							GeneratorUtilities.CreateThisOrBaseMethodInvocation(CreateXfMediatorMethodName, createBase: true)));
				}

				implGetBody.Add(SF.ReturnStatement(implementationProperyRef));

				// Derived classes redeclare Implementation with a narrower type, so new is added
				// to hide the inherited property explicitly.
				var implModifiers = GeneratorUtilities.InternalTokenList;
				if (implSymbol != null)
					implModifiers = implModifiers.Add(SF.Token(SyntaxKind.NewKeyword));

				implProperty = implProperty
					.WithModifiers(implModifiers)
					.WithAccessorList(GeneratorUtilities.CreatePropertyAccessors(SF.Block(implGetBody), null));

				definition.Properties.Add(new MemberDeclarationItem(ImplementationProperty, implProperty, null));

				// InitializeImplementation takes the root interface type in every class of a chain
				// so the override signatures match. For Foo (root), Bar : Foo and Baz : Bar, each
				// one that has its own implementation members declares
				// InitializeImplementation(IFooImplementation newImpl): Foo's is virtual and
				// stores the field, and the others override it.
				var baseImpl = this.GetRootImplementationSymbol(symbol);
				var implInitialization = new List<StatementSyntax>();

				// When the class declares events, the generated method first reads the current
				// Implementation into oldImpl, so handlers can be detached from it and attached to
				// newImpl before the new value is stored.
				var events = this.GetImplementationMembers(symbol).Where(s => s.Kind == SymbolKind.Event);
				if (events.Any())
				{
					implInitialization.Add(GeneratorUtilities.CreateSingleVariableLocal(
						GeneratorUtilities.Var,
						"oldImpl",
						GeneratorUtilities.CreateThisOrBaseMemberAccess(ImplementationProperty, createBase: true)));

					// Sorting by generated member name keeps the emitted statements in a stable
					// order, whatever order the symbols come in.
					var orderedEvents = events.OrderBy(e => this.Generator.GetMemberName(e).Identifier.ValueText).ToArray();
					var offImplStatements = new List<StatementSyntax>();
					var onImplStatements = new List<StatementSyntax>();
					foreach (var member in orderedEvents)
					{
						var memberName = this.Generator.GetMemberName(member).Identifier.ValueText;
						// These names must match those CreateEventItem gives the handler field and
						// forwarding method: an event named Clicked uses the field _clicked and
						// the method OnClicked.
						var handlerField = "_" + GeneratorUtilities.ToFirstCharLower(memberName);
						var onEventMethod = "On" + memberName;

						// detach our handler from the old implementation
						var ifdef = this.Generator.GetIfDef(member);
						// A handler is moved only when its handler field is non-null. The
						// statement is wrapped in the member's conditional-compilation symbol when
						// it has one.
						offImplStatements.Add(
							GeneratorUtilities.WithIfDef(ifdef, SF.IfStatement(
							GeneratorUtilities.EqualsNull(false, SF.IdentifierName(handlerField)),
							SF.ExpressionStatement(SF.AssignmentExpression(
								SyntaxKind.SubtractAssignmentExpression,
								GeneratorUtilities.CreateSimpleMemberAccess("oldImpl", memberName),
								GeneratorUtilities.CreateThisOrBaseMemberAccess(onEventMethod, createBase: true))))));

						// attach our handler to the new implementation
						ExpressionSyntax typedNewImplEvent = SF.IdentifierName("newImpl");
						// In a derived class newImpl is typed as the root interface, which lacks
						// events declared further down, so it is cast first, e.g.
						// ((IBarImplementation)newImpl).Clicked += OnClicked.
						if (implSymbol != null)
						{
							typedNewImplEvent = SF.ParenthesizedExpression(
								SF.CastExpression(SF.IdentifierName(implInterfaceName), typedNewImplEvent));
						}

						onImplStatements.Add(
							GeneratorUtilities.WithIfDef(ifdef, SF.IfStatement(
							GeneratorUtilities.EqualsNull(false, SF.IdentifierName(handlerField)),
							SF.ExpressionStatement(SF.AssignmentExpression(
								SyntaxKind.AddAssignmentExpression,
								GeneratorUtilities.CreateSimpleMemberAccess(typedNewImplEvent, memberName),
								GeneratorUtilities.CreateThisOrBaseMemberAccess(onEventMethod, createBase: true))))));
					}

					// Both blocks are null-guarded: when oldImpl is null only attaching happens,
					// and passing null for newImpl only detaches.
					implInitialization.Add(SF.IfStatement(
						GeneratorUtilities.EqualsNull(isEqualsOperator: false, expression: SF.IdentifierName("oldImpl")),
						SF.Block(offImplStatements)));
					implInitialization.Add(SF.IfStatement(
						GeneratorUtilities.EqualsNull(isEqualsOperator: false, expression: SF.IdentifierName("newImpl")),
						SF.Block(onImplStatements)));
				}

				// The root stores newImpl in _implementation; a derived class instead emits an
				// InitializeImplementation call with newImpl cast to its own interface, placed
				// after its own event rewiring.
				if (implSymbol == null)
				{
					implInitialization.Add(SF.ExpressionStatement(SF.AssignmentExpression(
						SyntaxKind.SimpleAssignmentExpression,
						SF.IdentifierName(ImplementationField), SF.IdentifierName("newImpl"))));
				}
				else
				{
					implInitialization.Add(GeneratorUtilities.CreateThisOrBaseMethodInvocation(InitializeImplementationMethod,
						createBase: false, argumentList: GeneratorUtilities.ToArgumentList(SF.CastExpression(SF.IdentifierName(implInterfaceName), SF.IdentifierName("newImpl")))));
				}

				// A root is internal virtual, or just internal when the symbol is sealed, because
				// C# rejects new virtual members in a sealed class; a derived class uses internal
				// override.
				var initImplMethod = SF.MethodDeclaration(GeneratorUtilities.Void, InitializeImplementationMethod)
					.WithModifiers(implSymbol == null
						? symbol.IsSealed ? GeneratorUtilities.InternalTokenList : GeneratorUtilities.InternalVirtualTokenList
						: GeneratorUtilities.InternalOverrideTokenList)
					.WithParameterList(GeneratorUtilities.ToParameterList("newImpl", SF.IdentifierName(this.GetImplementationInterfaceName(baseImpl))))
					.WithBody(SF.Block(implInitialization));

				definition.Methods.Add(new MemberDeclarationItem(InitializeImplementationMethod, initImplMethod));
			}

			// The base-most wrapper stores the concrete object as a plain object; the
			// ConcreteObject setter writes _concreteObject and then calls the partial
			// OnConcreteObjectSet hook, so the hook sees the new value.
			if (isBaseMostWrapper)
			{
				var objField = GeneratorUtilities.CreateSingleVariableField(
					GeneratorUtilities.Object, "_concreteObject", initializer: null)
						.WithModifiers(GeneratorUtilities.PrivateTokenList);

				definition.Fields.Add(new MemberDeclarationItem("_concreteObject", objField));

				definition.Methods.Add(new MemberDeclarationItem("OnConcreteObjectSet", GeneratorUtilities.CreatePartialMethod("OnConcreteObjectSet", createVirtual: false)));

				definition.Properties.Add(new MemberDeclarationItem(ConcreteObjectPropertyName,
					SF.PropertyDeclaration(GeneratorUtilities.Object, ConcreteObjectPropertyName)
						.WithModifiers(GeneratorUtilities.InternalTokenList)
						.WithAccessorList(GeneratorUtilities.CreatePropertyAccessors(
							SF.Block(SF.ReturnStatement(SF.IdentifierName("_concreteObject"))),
							SF.Block(
								SF.ExpressionStatement(SF.AssignmentExpression(
									SyntaxKind.SimpleAssignmentExpression,
									SF.IdentifierName("_concreteObject"), SF.IdentifierName("value"))),
								GeneratorUtilities.CreateThisOrBaseMethodInvocation("OnConcreteObjectSet", createBase: true))))));

			}

			// A main widget that is a widget element gets a public static method named by
			// ExternalObjectRegistrationInitMethodName, with an empty body and a doc comment;
			// calling it runs the type's static constructor, if one exists, before the empty body.
			if (this.Generator.AttributeInfo.HasMainWidgetAttribute(symbol) && IsWidgetElement(symbol))
			{
				var addRegsMethod = SF.MethodDeclaration(GeneratorUtilities.Void, ExternalObjectRegistrationInitMethodName)
					.WithModifiers(GeneratorUtilities.PublicStaticTokenList)
					.WithBody(SF.Block())
					.WithLeadingTrivia(SF.CarriageReturnLineFeed, SF.Trivia(
						DocumentCommentUtilities.CreateSingleLineComment(
							DocumentCommentUtilities.CreateLiteral("When declaring an instance of this control in XAML, this method can be invoked in code to ensure all necessary types are available at runtime."))));

				definition.Methods.Add(new MemberDeclarationItem(ExternalObjectRegistrationInitMethodName, addRegsMethod));
			}

			return definition;
		}

		/// <summary>
		/// Only parameterless constructors are supported; one with parameters is logged as an error
		/// and yields null. The generated constructor keeps the symbol's modifiers and calls
		/// OnCreated. A default constructor comment naming the class is added when no structured
		/// doc trivia resulted and IncludeDefaultCtorComment is set.
		/// </summary>
		protected internal override MemberDeclarationItem CreateConstructor(IMethodSymbol symbol)
		{
			if (!IsXamarinFormsWrapperType(symbol.ContainingType))
				return base.CreateConstructor(symbol);

			if (symbol.Parameters.Any())
			{
				this.Generator.LogError(symbol, "Cannot currently handle ctor with parameters.");
				return null;
			}

			var info = this.Generator.GetTypeInfo(symbol.ContainingType);

			var name = info.Name;

			var declaration = SF.ConstructorDeclaration(name)
				.WithModifiers(GeneratorUtilities.GetModifierTokenLists(symbol))
				.WithBody(SF.Block(GeneratorUtilities.CreateThisOrBaseMethodInvocation(OnCreatedMethodName, createBase: true)));

			declaration = this.Generator.WithDocumentCommentAndAttributes(symbol, declaration);
			if (!declaration.HasStructuredTrivia && Generator.IncludeDefaultCtorComment)
				declaration = declaration.WithLeadingTrivia(CreateDefaultConstructorTrivia(info.Name));

			return new MemberDeclarationItem(info.Name, declaration);
		}

		/// <summary>
		/// Rejects static events, events whose delegate returns a value, delegates without exactly
		/// two parameters and explicit interface implementations, logging each one and returning
		/// null. An event on an interface becomes a plain event field. Otherwise the result is a
		/// private handler field, a private On&lt;Event&gt; method and a public event whose
		/// accessors come from CreateEventAccessors, all under one item keyed by the event name.
		/// </summary>
		protected internal override MemberDeclarationItem CreateEventItem(IEventSymbol symbol)
		{
			if (!IsXamarinFormsWrapperType(symbol.ContainingType))
				return base.CreateEventItem(symbol);

			if (symbol.IsStatic)
			{
				this.Generator.LogError(symbol, "Static events are not currently supported.");
				return null;
			}

			var invokeMethod = ((INamedTypeSymbol)symbol.Type).DelegateInvokeMethod;
			if (!invokeMethod.ReturnsVoid)
			{
				this.Generator.LogError(symbol, "Events with non-void return parameters are not currently supported.");
				return null;
			}

			if (invokeMethod.Parameters.Count() != 2)
			{
				this.Generator.LogError(symbol, "Only events 2 parameters are not currently supported.");
				return null;
            }

			// symbolToUse is the member the event actually implements; comparing it with symbol
			// detects an explicit interface implementation, which is rejected just below.
			var eventType = this.Generator.QualifiedRenameVisitor.Visit(symbol.Type);
			var symbolToUse = ApiGenerator.GetActualMemberSymbol(symbol);
			var eventName = this.Generator.GetMemberName(symbolToUse).Identifier.ValueText;

			if (symbolToUse != symbol)
			{
				this.Generator.LogError(symbol, "Events for explicit interface implementations are not currently supported.");
				return null;
			}

            if (symbol.ContainingType.TypeKind == TypeKind.Interface)
            {
				var eventFieldDeclaration = SF.EventFieldDeclaration(SF.VariableDeclaration(eventType)
					.WithVariables(SF.SingletonSeparatedList(SF.VariableDeclarator(eventName))));
				eventFieldDeclaration = this.Generator.WithDocumentCommentAndAttributes(symbol, eventFieldDeclaration);
				return new MemberDeclarationItem(eventName, eventFieldDeclaration, null);
            }

			var declarationItems = SF.List<MemberDeclarationSyntax>();

			var handlerField = symbolToUse == symbol
				? "_" + GeneratorUtilities.ToFirstCharLower(eventName)
				: "_" + symbolToUse.ContainingType.Name + "_" + GeneratorUtilities.ToFirstCharLower(eventName);

			var onEventMethod = symbolToUse == symbol
				? "On" + eventName
				: "On" + symbolToUse.ContainingType.Name + symbolToUse.Name;

			// event argument type
			var sender = this.Generator.QualifiedRenameVisitor.Visit(invokeMethod.Parameters[1].Type);

			// handler field
			var field = GeneratorUtilities.CreateSingleVariableField(eventType, handlerField, null)
				.WithModifiers(GeneratorUtilities.PrivateTokenList);
			declarationItems = declarationItems.Add(field);

			// on__event
			var parametersList = SF.ParameterList();
			// Parameter names are collected so GetTempLocalVariable can pick a local name based on
			// handler that does not collide with any parameter inside On<Event>.
			var paramNames = new HashSet<string>();

			// On<Event> mirrors the delegate's parameters with renamed types, so it can be
			// attached directly to the implementation's event, as InitializeImplementation does.
			foreach (var p in invokeMethod.Parameters)
			{
				paramNames.Add(p.Name);
				var prm = GeneratorUtilities.ToParameter(p.Name, this.Generator.QualifiedRenameVisitor.Visit(p.Type));
				parametersList = parametersList.AddParameters(prm);
			}

			var sendParam = invokeMethod.Parameters[1];
			var tempVariableName = TypeBuilderBase.GetTempLocalVariable(paramNames, "handler");
			var onMethodBody = CreateOnEventMethodBody(symbol, handlerField, sender,
				SF.IdentifierName(sendParam.Name), tempVariableName);
			var onMethodDeclaration = SF.MethodDeclaration(GeneratorUtilities.Void, onEventMethod)
				.WithModifiers(GeneratorUtilities.PrivateTokenList)
				.WithParameterList(parametersList)
				.WithBody(onMethodBody);
			declarationItems = declarationItems.Add(onMethodDeclaration);

			TypeSyntax interfaceName = null;

			if (symbolToUse != symbol)
			{
				interfaceName = SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(symbolToUse.ContainingType);
			}

			// The accessors reach the implementation through the literal name Implementation, the
			// same member CreateClassDefinition generates.
			var eventDeclaration = SF.EventDeclaration(eventType, eventName)
				.WithAccessorList(TypeBuilderBase.CreateEventAccessors(eventName, onEventMethod, handlerField,
					eventType, "Implementation", interfaceName: interfaceName, hasKeyedBindableProperty: true));

			if (symbol != symbolToUse)
			{
				eventDeclaration = eventDeclaration
					.WithExplicitInterfaceSpecifier(SF.ExplicitInterfaceSpecifier(
						(NameSyntax)this.Generator.QualifiedRenameVisitor.Visit(symbolToUse.ContainingType)));
				eventName = GeneratorUtilities.RemoveGlobalAliasQualifier(this.Generator.QualifiedRenameVisitor.Visit(symbolToUse.ContainingType)) + "." + this.Generator.GetMemberName(symbolToUse);
			}
			else
			{
				eventDeclaration = eventDeclaration
					.WithModifiers(GeneratorUtilities.PublicTokenList);
			}

			eventDeclaration = this.Generator.WithDocumentCommentAndAttributes(symbol, eventDeclaration);
			// we need to clear the member description's line decorator which gets embedded based on where the event's defined in the external scope
			var trivia = eventDeclaration.GetLeadingTrivia();
			// The saved doc trivia is left off while AddAdditionalAttributes runs and is put back
			// at the front afterwards, before AddMemberDescription runs on the finished
			// declaration.
			eventDeclaration = eventDeclaration.WithLeadingTrivia(SyntaxTriviaList.Empty);
			eventDeclaration = AddAdditionalAttributes(symbol, eventName, eventDeclaration);
			eventDeclaration = GeneratorUtilities.InsertLeadingTrivia(eventDeclaration, trivia);
			eventDeclaration = this.AddMemberDescription(symbol, eventName, eventDeclaration);

			declarationItems = declarationItems.Add(eventDeclaration);

			return new MemberDeclarationItem(eventName, declarationItems, null);
		}

		/// <summary>
		/// Fields of wrapper types are not generated: the call logs an error, reports isProperty as
		/// false and returns null, so the member is dropped.
		/// </summary>
		protected internal override MemberDeclarationItem CreateFieldItem(IFieldSymbol symbol, out bool isProperty)
		{
			if (!IsXamarinFormsWrapperType(symbol.ContainingType))
				return base.CreateFieldItem(symbol, out isProperty);

			this.Generator.LogError(symbol, "The XamarinForms Api generator doesn't support/handle fields currently. Should this become a property if it's get/set? A constant if it can be? A static readonly if its something we can wrap?");
			isProperty = false;
			return null;
		}

		/// <summary>
		/// Checks the containing type rather than the symbol; for a wrapper containing type, the
		/// interface is logged as unsupported and null is returned.
		/// </summary>
		protected override InterfaceDefinition CreateInterfaceDefinition(INamedTypeSymbol symbol)
		{
			if (!IsXamarinFormsWrapperType(symbol.ContainingType))
				return base.CreateInterfaceDefinition(symbol);

			this.Generator.LogError(symbol, "The XamarinForms Api generator doesn't support/handle interfaces currently. We should probably generate a public interface and may need an adapter class in the renderer?");
			return null;
		}

		/// <summary>
		/// For wrapper types the InternalObject body is supplied here: if the type owns the
		/// mediator and ConcreteObject is null, CreateXfMediator runs first, then the widget
		/// utilities' FromExternalObject(ConcreteObject) is returned. The base class wraps these
		/// statements into the explicit member.
		/// </summary>
		protected override MemberDeclarationSyntax[] CreateIWidgetExternalObjectImpl(INamedTypeSymbol symbol, bool isXamarinForms)
		{
			if (this.IsXamarinFormsWrapperType(symbol))
			{
				var concreteObject = GeneratorUtilities.CreateThisOrBaseMemberAccess(
					ConcreteObjectPropertyName, createBase: true);

				var statements = new List<StatementSyntax>();

				if (this.OwnsMediator(symbol))
				{
					statements.Add(SF.IfStatement(
						GeneratorUtilities.EqualsNull(true, concreteObject),
						GeneratorUtilities.CreateThisOrBaseMethodInvocation(
							CreateXfMediatorMethodName, createBase: true)));
				}

				var invocation = this.Generator.InvokeWidgetUtilitiesMethod("FromExternalObject")
					.WithArgumentList(GeneratorUtilities.ToArgumentList(concreteObject));
				statements.Add(SF.ReturnStatement(invocation));

				return base.CreateIWidgetExternalObjectImpl(symbol, isXamarinForms, statements.ToArray());
			}

			return base.CreateIWidgetExternalObjectImpl(symbol, isXamarinForms);
		}

		/// <summary>
		/// Methods of non-wrapper types go to the base builder. A static method of a wrapper type
		/// goes there too, but only when its return type and every parameter type come out the same
		/// through QualifiedRenameVisitor and the default visitor; otherwise it is logged and
		/// dropped. Instance methods become a forwarder to Implementation.
		/// </summary>
		protected internal override MemberDeclarationItem CreateMethodItem(IMethodSymbol symbol)
		{
			bool createBase = false;
			if (!IsXamarinFormsWrapperType(symbol.ContainingType))
			{
				createBase = true;
			}
			else if (symbol.IsStatic)
			{
				createBase = true;
				if (!symbol.ReturnsVoid
					&& !(Generator.QualifiedRenameVisitor.Visit(symbol.ReturnType).IsEquivalentTo(SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(symbol.ReturnType))))
				{
					createBase = false;
				}
				else
				{
					foreach (var p in symbol.Parameters)
					{
						if (!(Generator.QualifiedRenameVisitor.Visit(p.Type).IsEquivalentTo(SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(p.Type))))
						{
							createBase = false;
							break;
						}
					}
				}
				if (!createBase)
				{
					this.Generator.LogError(symbol, "Static members of XamWidget types are not currently supported.");
					return null;
				}
			}

			if (createBase)
			{
				return base.CreateMethodItem(symbol);
			}

			// outerParams declare the public signature; internalArgs pass the same names, with ref
			// and out kept, to the implementation call.
			ParameterListSyntax outerParams;
			ArgumentListSyntax internalArgs;
			GetParametersAndArguments(symbol, out outerParams, out internalArgs);

			var hasImplExpression = GeneratorUtilities.EqualsNull(isEqualsOperator: false,
				expression: SF.IdentifierName(ImplementationProperty));

			ExpressionSyntax callImpl = SF.InvocationExpression(SF.MemberAccessExpression(
					SyntaxKind.SimpleMemberAccessExpression,
					SF.IdentifierName(ImplementationProperty), SF.IdentifierName(symbol.Name))
				).WithArgumentList(internalArgs);

			// When Implementation is null, the else branch must satisfy definite assignment: each
			// out parameter is set to default and a non-void method returns default. For bool
			// TryGet(int key, out string value) the result is: if (Implementation != null) return
			// Implementation.TryGet(key, out value); else { value = default(string); return
			// default(bool); }.
			var nonRefArguments = new List<StatementSyntax>();
			foreach (var arg in symbol.Parameters)
			{
				if (arg.RefKind == RefKind.Out)
				{
					var argType = this.Generator.QualifiedRenameVisitor.Visit(arg.Type);
					nonRefArguments.Add(SF.ExpressionStatement(GeneratorUtilities.Assign(
						SF.IdentifierName(arg.Name), SF.DefaultExpression(argType))));
				}
			}

			TypeSyntax outerMethodType;
			StatementSyntax outerMethodBody;
			if (symbol.ReturnsVoid)
			{
				outerMethodType = GeneratorUtilities.Void;
				outerMethodBody = SF.Block(SF.ExpressionStatement(callImpl));
			}
			else
			{
				outerMethodType = this.Generator.QualifiedRenameVisitor.Visit(symbol.ReturnType);
				nonRefArguments.Add(SF.ReturnStatement(SF.DefaultExpression(outerMethodType)));
				outerMethodBody = SF.Block(SF.ReturnStatement(callImpl));
			}

			var outerIfStatements = new List<StatementSyntax>();
			outerIfStatements.Add(SF.IfStatement(
				hasImplExpression,
				outerMethodBody,
				nonRefArguments.Count == 0 ? null : SF.ElseClause(SF.Block(nonRefArguments))));

			var outerMethodModifiers = GetNewMemberTokens(symbol);
			var actualSymbol = ApiGenerator.GetActualMemberSymbol(symbol);
			// The public name comes from GetMemberName on the actual symbol, while the
			// implementation call uses the symbol's own name.
			var outerMethodName = this.Generator.GetMemberName(actualSymbol).Identifier.ValueText;
			var outerMethodDeclaration = SF.MethodDeclaration(outerMethodType, outerMethodName)
				.WithModifiers(outerMethodModifiers)
				.WithParameterList(outerParams)
				.WithBody(SF.Block(outerIfStatements));

			outerMethodDeclaration = this.Generator.WithDocumentCommentAndAttributes(symbol, outerMethodDeclaration);
			return new MemberDeclarationItem(outerMethodName, outerMethodDeclaration);
		}

		/// <summary>
		/// Operators on wrapper types only produce a warning and are left out of the output.
		/// </summary>
		protected internal override MemberDeclarationItem CreateOperatorItem(IMethodSymbol symbol)
		{
			if (!IsXamarinFormsWrapperType(symbol.ContainingType))
				return base.CreateOperatorItem(symbol);

			this.Generator.LogWarning(symbol, "The XamarinForms Api generator doesn't support/handle operator overloads. What is the expected result for this? Once we know we should update the api generator. For now its being ignored.");
			return null;
		}

		/// <summary>
		/// Turns a wrapper property into up to three members: an optional internal static
		/// BindablePropertyKey, a public static BindableProperty, and a CLR property that reads
		/// with GetValue and writes with SetValue. Most of the work is choosing the Create
		/// arguments: the default value, a validateValue callback that marks the property as set,
		/// and a defaultValueCreator for defaults that are computed or must be constructed per
		/// object.
		/// </summary>
		protected internal override MemberDeclarationItem CreatePropertyItem(IPropertySymbol symbol,
			string newPropertyName, SplitPropertyItem splitPropertyItem, DocumentationCommentTriviaSyntax splitPropertyDocComment)
		{
			if (!IsXamarinFormsWrapperType(symbol.ContainingType))
				return base.CreatePropertyItem(symbol, newPropertyName, splitPropertyItem, splitPropertyDocComment);

			if (symbol.IsStatic)
			{
				this.Generator.LogError(symbol, "Static members of XamWidget types are not currently supported.");
				return null;
			}

            // A split property carries its own type info; otherwise the type comes from the
            // symbol.
            var propertyType = splitPropertyItem == null
				? IGTypeSymbol.FromType(symbol.Type, this.Generator)
				: splitPropertyItem.Info.PropertyType;

			var typeName = propertyType.TypeSyntax;

			var externalObjectTypeName = this.Generator.QualifiedRenameVisitor.Visit(symbol.ContainingType);

			// For a property named Brush these are BrushProperty and BrushPropertyKey.
			var depPropName = GetDependencyPropertyName(newPropertyName, false);
			var depPropKeyName = GetDependencyPropertyName(newPropertyName, true);

			var needsSetter = this.Generator.NeedsPropertySetter(symbol, splitPropertyItem);
			// ((ExternalType)o) is how generated lambdas reach the bindable object passed as o;
			// the dynamic default, MarkHasValue and CreateDefault<Name> expressions all use it.
			var extObjectRef = SF.ParenthesizedExpression(
				SF.CastExpression(externalObjectTypeName, SF.IdentifierName("o")));

            // A dynamic default is an expression evaluated against the object; it becomes the
            // defaultValueCreator unless the property carries
            // XamWrapperCreateDefaultValueAttribute.
            ExpressionSyntax defaultValueExpression = this.Generator.GetDynamicDefaultValue(extObjectRef, symbol, splitPropertyItem, optionalArgumentsInUse: true);

			// if we don't have a dynamic specified value, check for a static value
			var staticDefaultExpression = this.Generator.GetDefaultValue(symbol, splitPropertyItem, optionalArgumentsInUse: true);

			var collectionType = this.Generator.GetCollectionType(propertyType.TypeSymbol as INamedTypeSymbol);

			// a default(T) value may be assigned a new instance in the parameterless constructor; use that instance instead
			if (staticDefaultExpression is DefaultExpressionSyntax)
			{
				// Only a parameterless instance constructor declared in source is inspected, and
				// only a new-object assignment to the property or its backing field replaces the
				// default.
				var constructor = symbol.ContainingType.Constructors.FirstOrDefault(c => !c.IsStatic && c.Parameters.Length == 0);
				var ctorSyntaxReference = constructor != null ? constructor.DeclaringSyntaxReferences.FirstOrDefault() : null;

				if (ctorSyntaxReference != null)
				{
					var ctorDeclaration = ctorSyntaxReference.GetSyntax(this.Generator.CancellationToken) as ConstructorDeclarationSyntax;
					if (ctorDeclaration != null)
					{
						var backingField = this.Generator.DefaultValueGenerator.GetBackingField(symbol);
						var assignedValue = DefaultValueHelper.GetAssignment(this.Generator, symbol, backingField, ctorDeclaration);
						if (assignedValue is ObjectCreationExpressionSyntax)
						{
							staticDefaultExpression = assignedValue;
						}
					}
				}
			}

			// handle the fact that custom objects cannot be constructed in field initializers (for the default value)
			var createNewObjectExpression = staticDefaultExpression as ObjectCreationExpressionSyntax;
			// The root check tells an expression found in a source tree apart from one that is its
			// own tree; only the former is bound with the semantic model. Conversion-only types
			// get ConvertFromType around the re-qualified creation, other types just get their
			// name renamed, and when binding finds no symbol the whole expression is converted.
			if (createNewObjectExpression != null && !createNewObjectExpression.SyntaxTree.GetRoot(this.Generator.CancellationToken).IsEquivalentTo(createNewObjectExpression))
			{
				// Any exception while binding or converting is swallowed, and
				// staticDefaultExpression keeps the value it had before the failing step.
				try
				{
					var symbolInfo = this.Generator.GetSemanticModel(createNewObjectExpression.SyntaxTree).GetSymbolInfo(createNewObjectExpression.Type);
					var typeInfo = this.Generator.GetTypeInfo(propertyType.TypeSymbol, includeBase: false);

					if (symbolInfo.Symbol != null)
					{
						if (typeInfo != null && typeInfo.IsConversionOnly)
						{
							staticDefaultExpression = this.Generator.ConvertFromType(
								propertyType.TypeSymbol,
								createNewObjectExpression.WithType(SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(symbolInfo.Symbol)),
								symbol.ContainingType, symbol);
						}
						else
						{
							staticDefaultExpression = createNewObjectExpression
							.WithType(this.Generator.QualifiedRenameVisitor.Visit(symbolInfo.Symbol));
						}
					}
					else if (propertyType.TypeSymbol != null)
					{
						staticDefaultExpression = this.Generator.ConvertFromType(propertyType.TypeSymbol, staticDefaultExpression, symbol.ContainingType, symbol);
					}
				}
				catch
				{
				}
			}

			// passed as defaultValueCreator to construct the default value (as opposed to using staticDefaultExpression)
            ExpressionSyntax defaultValueCreatorExpression = staticDefaultExpression;

			// this is specified to handle externally created values for various types (like PX and ForeGround)
			var createDefaultValueAttribute = AttributeUtilities.GetAttribute(symbol.GetAttributes(), typeof(XamWrapperCreateDefaultValueAttribute).Name);

			// With a dynamic default and no create-default attribute, the dynamic default becomes
			// the creator and the static default is left as is.
			if (createDefaultValueAttribute == null && defaultValueExpression != null)
			{
				defaultValueCreatorExpression = defaultValueExpression;
			}
			else if (propertyType.TypeKind != TypeKind.TypeParameter
				&& !propertyType.IsValueType
				&& !staticDefaultExpression.IsEquivalentTo(GeneratorUtilities.Null))
			{
                ExpressionSyntax nullExpression = GeneratorUtilities.Null;

				// we need to convert this method because we don't know if the anyref requires this
				var typeInfo = this.Generator.GetTypeInfo(propertyType.TypeSymbol, includeBase: false);
				// When the type's ConvertToInternal differs from the generator's reference
				// conversion, a plain null is passed through ConvertFromType as well, so the
				// default has the external form.
				if (typeInfo != null
					&& typeInfo.ConvertToInternal != this.Generator.ReferenceConversion.Item1)
				{
					nullExpression = this.Generator.ConvertFromType(propertyType.TypeSymbol, nullExpression, parentType: null, member: null);
				}

				// if we're using a custom default value creator, just pass back null instead.
				if (createDefaultValueAttribute != null)
				{
					staticDefaultExpression = nullExpression;
				}

				// if we need dynamic default value, then we'll use that
				else if (AttributeUtilities.GetAttribute(symbol.GetAttributes(), typeof(DynamicDefaultValueAttribute).Name) != null)
				{
					staticDefaultExpression = nullExpression;
				}
				
				// this is specified as default(T)
				else if (!(staticDefaultExpression is LiteralExpressionSyntax)
					&& propertyType.SpecialType != SpecialType.System_String
			        && (typeInfo == null || typeInfo.AutoGenerate)) // for non auto generated types like colors, use staticDefaultExpression as NULL
				{
					staticDefaultExpression = nullExpression;
				}
			}

			var getterSetterExpressions = SF.List<MemberDeclarationSyntax>();

			var argumentList = GeneratorUtilities.ToArgumentList(
				GeneratorUtilities.CreateLiteralExpression(newPropertyName),
				SF.TypeOfExpression(typeName),
				SF.TypeOfExpression(externalObjectTypeName),
				staticDefaultExpression);

			// Settable properties get validateValue: (o, v) => {
			// ((ExternalType)o).MarkHasValue("Name"); return true; }, which accepts every value
			// and records on the object that this property was assigned.
			if (needsSetter)
			{
				argumentList = argumentList.AddArguments(
					SF.Argument(SF.ParenthesizedLambdaExpression(SF.Block(
						SF.ExpressionStatement(
							SF.InvocationExpression(
								SF.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
									SF.ParenthesizedExpression(SF.CastExpression(externalObjectTypeName, SF.IdentifierName("o"))),
									SF.IdentifierName("MarkHasValue")))
							.WithArgumentList(GeneratorUtilities.ToArgumentList(
								GeneratorUtilities.CreateLiteralExpression(newPropertyName)))),
						SF.ReturnStatement(SF.LiteralExpression(SyntaxKind.TrueLiteralExpression))))
						.WithParameterList(GeneratorUtilities.ToParameterList("o", "v")))
						.WithNameColon(SF.NameColon(SF.IdentifierName("validateValue"))));
			}

			bool useDefaultValueCreator = createDefaultValueAttribute != null || defaultValueExpression != null;

			// the static default was replaced, so construct the original value through the creator
			if (defaultValueCreatorExpression != staticDefaultExpression && !(defaultValueCreatorExpression is DefaultExpressionSyntax))
			{
				useDefaultValueCreator = true;
			}

			if (useDefaultValueCreator)
			{
				CSharpSyntaxNode creatorBody = defaultValueCreatorExpression;
				// With the create-default attribute, the creator calls a method named
				// CreateDefault plus the property name on the object, e.g. CreateDefaultForeground
				// for Foreground, and returns its result.
				if (createDefaultValueAttribute != null)
				{
					creatorBody = SF.Block(
						GeneratorUtilities.CreateSingleVariableLocal(propertyType.TypeSyntax, "defaultInstance",
							GeneratorUtilities.CreateMethodInvocation("CreateDefault" + newPropertyName, extObjectRef)),
						SF.ReturnStatement(SF.IdentifierName("defaultInstance")));
				}

				argumentList = argumentList.AddArguments(
					SF.Argument(SF.ParenthesizedLambdaExpression(creatorBody)
						.WithParameterList(GeneratorUtilities.ToParameterList("o")))
						.WithNameColon(SF.NameColon(SF.IdentifierName("defaultValueCreator"))));
			}

			// Xamarin.Forms.BindableProperty
			var dependencyPropertyInitializer = SF.InvocationExpression(
				needsSetter
					? BindablePropertyCreateMethod
					: BindablePropertyCreateReadOnlyMethod)
				.WithArgumentList(argumentList);

			FieldDeclarationSyntax bindablePropertyKeyField = null;

			// For a read-only property the Create call initializes the internal key field, and the
			// public field is read from the key's BindableProperty.
			if (!needsSetter)
			{
				// Xamarin.Forms.BindablePropertyKey
				bindablePropertyKeyField = GeneratorUtilities.CreateSingleVariableField(_DependencyPropertyKeyType, depPropKeyName, dependencyPropertyInitializer)
					.WithModifiers(GeneratorUtilities.InternalStaticReadOnlyTokenList);
			}

			FieldDeclarationSyntax bindablePropertyField;
			if (needsSetter)
			{
				bindablePropertyField = GeneratorUtilities.CreateSingleVariableField(
					_DependencyPropertyType,
					depPropName, dependencyPropertyInitializer);
			}
			else
			{
				bindablePropertyField = GeneratorUtilities.CreateSingleVariableField(
					_DependencyPropertyType,
					depPropName,
					SF.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, SF.IdentifierName(depPropKeyName), SF.IdentifierName("BindableProperty")));
			}

			// The public field gets a one-line doc comment of the form: Identifies the <see
			// cref="Name"/> bindable property.
			bindablePropertyField =	bindablePropertyField
				.WithModifiers(GeneratorUtilities.PublicStaticReadOnlyTokenList)
				.WithLeadingTrivia(SF.Trivia(DocumentCommentUtilities.CreateSingleLineComment(
					DocumentCommentUtilities.CreateLiteral("Identifies the "), 
					DocumentCommentUtilities.CreateSee(SF.NameMemberCref(SF.IdentifierName(newPropertyName))), 
					DocumentCommentUtilities.CreateLiteral(" bindable property."))));

			// add a blank line before the bindable property when there is no bindable property key before it
			if (bindablePropertyKeyField == null)
				bindablePropertyField = GeneratorUtilities.InsertLeadingTrivia(bindablePropertyField, SF.CarriageReturnLineFeed);

			// The getter casts GetValue(NameProperty) to the property type.
			var getAccessor = SF.AccessorDeclaration(
				SyntaxKind.GetAccessorDeclaration,
				SF.Block(SF.ReturnStatement(SF.CastExpression(typeName,
					SF.InvocationExpression(GeneratorUtilities.CreateThisOrBaseMemberAccess("GetValue", createBase: true),
						GeneratorUtilities.ToArgumentList(SF.IdentifierName(depPropName)))))));

			// check if readonly
			AccessorDeclarationSyntax setAccessor = null;

			// The setter passes NameProperty when settable and NamePropertyKey otherwise; in the
			// read-only case it is made internal so outside code cannot assign.
			setAccessor = SF.AccessorDeclaration(
				SyntaxKind.SetAccessorDeclaration,
				SF.Block(SF.ExpressionStatement(SF.InvocationExpression(
					GeneratorUtilities.CreateThisOrBaseMemberAccess("SetValue", createBase: true),
						GeneratorUtilities.ToArgumentList(
							SF.IdentifierName(needsSetter ? depPropName : depPropKeyName),
							SF.IdentifierName("value"))))));

			if (!needsSetter)
				setAccessor = setAccessor.WithModifiers(GeneratorUtilities.InternalTokenList);

			var explicitPropertyDeclaration = this.CreatePropertySyntax(symbol, propertyType, newPropertyName,
				setAccessor == null
				? SF.SingletonList(getAccessor)
				: SF.List(new AccessorDeclarationSyntax[] { getAccessor, setAccessor }),
				splitPropertyItem, splitPropertyDocComment);


			// The key is emitted before the public field because C# static field initializers run
			// in textual order, and the public field reads the key's BindableProperty during
			// initialization.
			if (bindablePropertyKeyField != null)
				getterSetterExpressions = getterSetterExpressions.Add(bindablePropertyKeyField);

			getterSetterExpressions = getterSetterExpressions.Add(bindablePropertyField)
				.Add(explicitPropertyDeclaration);


			return new MemberDeclarationItem(newPropertyName, getterSetterExpressions, null);
		}

		/// <summary>
		/// Structs nested in wrapper types are logged as unsupported and dropped.
		/// </summary>
		protected override StructDefinition CreateStructDefinition(INamedTypeSymbol symbol)
		{
			if (!IsXamarinFormsWrapperType(symbol.ContainingType))
				return base.CreateStructDefinition(symbol);

			this.Generator.LogError(symbol, "The XamarinForms Api generator doesn't support/handle structures currently. We should probably generate a public struct? Do we have to worry about impl? Is there something in a pcl that can be wrapped?");
			return null;
		}

		/// <summary>
		/// A collection type whose item type is a wrapper becomes its own public partial class.
		/// Everything else is built by the base builder, after which a wrapper with implementation
		/// members also gets its internal I&lt;Name&gt;Implementation interface in the same
		/// namespace.
		/// </summary>
		public override void CreateTypes(CompilationBuilder builder, INamedTypeSymbol symbol, string @namespace)
		{
			var collectionType = this.Generator.GetCollectionType(symbol);
			if (collectionType != null && IsXamarinFormsWrapperType(collectionType.Item1.TypeArguments[0]))
			{
				var info = this.Generator.GetTypeInfo(symbol);
				var internalItemTypeSyntax = this.Generator.QualifiedRenameVisitor.Visit(collectionType.Item1.TypeArguments[0]);

				var declaration = SF.ClassDeclaration(info.Name)
					.WithTypeParameterList(GetPublicTypeParameterList(symbol))
					.WithConstraintClauses(GetPublicTypeConstraintClausesList(symbol))
					.WithModifiers(GeneratorUtilities.PublicPartialTokenList);

				ClassDefinition definition = null;
				// If the collection's base type has generated type info, the class derives from
				// that renamed base; otherwise it derives from the generator's
				// ObservableCollection type with the renamed item type as its single type
				// argument, e.g. ObservableCollection<Foo> for items of Foo.
				if (this.Generator.GetTypeInfo(symbol.BaseType,includeBase: true) != null)
				{
					definition = new ClassDefinition(declaration.WithBaseList(
						GeneratorUtilities.ToBaseList(
							this.Generator.QualifiedRenameVisitor.Visit(symbol.BaseType))));
				}
				else
				{
					definition = new ClassDefinition(declaration.WithBaseList(
					GeneratorUtilities.ToBaseList(
						this.Generator.ObservableCollectionType.WithRight(((GenericNameSyntax)this.Generator.ObservableCollectionType.Right).WithTypeArgumentList(
							SF.TypeArgumentList(SF.SingletonSeparatedList<TypeSyntax>(internalItemTypeSyntax)))))));
				}

				this.Generator.WithDocumentCommentAndAttributes(symbol, definition,
					d => d.Declaration.GetLeadingTrivia(),
					(d, t) => { d.WithLeadingTrivia(t); return d; },
					(d, a) => { d.AddAttributeLists(a); return d; } );

				// Without a doc comment from the source, the class gets: A collection of <see
				// cref="Foo"/> instances.
				if (!definition.HasStructuredTriviaForType)
				{
					definition.WithLeadingTrivia(SF.TriviaList(
						SF.CarriageReturnLineFeed,
						SF.Trivia(DocumentCommentUtilities.CreateSingleLineComment(
							DocumentCommentUtilities.CreateLiteral("A collection of "), DocumentCommentUtilities.CreateSee(SF.NameMemberCref(internalItemTypeSyntax)), DocumentCommentUtilities.CreateLiteral(" instances.")))));
				}

				definition.SortMembers(this.Generator.MemberItemComparer);

				builder.AddType(@namespace,
					this.Generator.WithIfDef(symbol, definition.CreateType(createPartial: true)), GeneratedTypeKind.MainPublicType);
			}
			else
			{
				base.CreateTypes(builder, symbol, @namespace);

				if (this.GetImplementationMembers(symbol).Any())
				{
					var implInterfaceName = this.GetImplementationInterfaceName(symbol);

					// The interface is internal partial and, when an ancestor has implementation
					// members, extends that ancestor's interface, mirroring the class's
					// Implementation chain.
					var implInterface = new InterfaceDefinition(SF.InterfaceDeclaration(implInterfaceName)
						.WithModifiers(GeneratorUtilities.InternalPartialTokenList));

					var baseImplSymbol = this.GetBaseImplementationSymbol(symbol);
					if (baseImplSymbol != null)
					{
						implInterface.AddBaseType(SF.SimpleBaseType(SF.IdentifierName(this.GetImplementationInterfaceName(baseImplSymbol))));
					}

					// Events become event field declarations and ordinary methods become bodiless
					// declarations built with the same parameter construction as the forwarders;
					// each keeps its member's conditional-compilation symbol.
					foreach (var member in this.GetImplementationMembers(symbol))
					{
						switch (member.Kind)
						{
							case SymbolKind.Event:
								var eventMember = (IEventSymbol)member;
								var eventType = this.Generator.QualifiedRenameVisitor.Visit(eventMember.Type);

								var symbolToUse = ApiGenerator.GetActualMemberSymbol(member);
								var memberName = this.Generator.GetMemberName(symbolToUse).Identifier.ValueText;

								var eventDecl = SF.EventFieldDeclaration(SF.VariableDeclaration(eventType)
									.WithVariables(SF.SingletonSeparatedList(SF.VariableDeclarator(memberName))));

								implInterface.Events.Add(new MemberDeclarationItem(memberName, eventDecl, null).WithIfDef(this.Generator.GetIfDef(member)));
								break;
							case SymbolKind.Method:
								var methodMember = (IMethodSymbol)member;
								ParameterListSyntax parameters;
								ArgumentListSyntax unused;
								this.GetParametersAndArguments(methodMember, out parameters, out unused);

								var retValue = methodMember.ReturnsVoid
									? GeneratorUtilities.Void
									: this.Generator.QualifiedRenameVisitor.Visit(methodMember.ReturnType);

								var methodName = this.Generator.GetMemberName(member).Identifier.ValueText;
								var methodDecl = SF.MethodDeclaration(retValue, methodName)
									.WithParameterList(parameters)
									.WithSemicolonToken(GeneratorUtilities.Semicolon);

								implInterface.Methods.Add(new MemberDeclarationItem(methodName, methodDecl, null).WithIfDef(this.Generator.GetIfDef(member)));
								break;
							default:
								this.Generator.LogError(member, String.Format("The API generator wants to create a member for '{1}' on the '{0}' but the logic to create the interface doesn't support it yet. The CreateTypes probably needs to be updated.", implInterfaceName, member.Name));
								break;
						}
					}

					var implInterfaceType = implInterface.CreateType(createPartial: false);
					builder.AddType(@namespace, this.Generator.WithIfDef(symbol, implInterfaceType), GeneratedTypeKind.MainPublicType);
				}
			}
		}

		internal override string ExternalObjectMemberName
		{
			get { return "XfExternalObject"; }
		}

		internal override string ExternalObjectRegistrationClassName
		{
			get { return "XFExternalObjectRegistration"; }
		}

		/// <summary>
		/// Adds a type converter attribute for a property that needs a setter, is not an explicit
		/// interface implementation (its actual member symbol is itself) and has a type
		/// NeedsTypeConverterAttribute accepts; an empty attribute list is created when the base
		/// returned null.
		/// </summary>
		protected override AttributeListSyntax GetAdditionalPropertyAttributes(ISymbol originalSymbol, IGTypeSymbol propertyType, string newPropertyName, SplitPropertyItem splitPropertyItem)
		{
			var attributeList = base.GetAdditionalPropertyAttributes(originalSymbol, propertyType, newPropertyName,
				splitPropertyItem);
			var propertySymbol = originalSymbol as IPropertySymbol;
			if (propertySymbol != null && Generator.NeedsPropertySetter(propertySymbol, splitPropertyItem)
				&& (object)propertySymbol == (object)ApiGenerator.GetActualMemberSymbol(propertySymbol)
				&& NeedsTypeConverterAttribute(propertySymbol.Type))
			{
				if (attributeList == null)
				{
					attributeList = SyntaxFactory.AttributeList();
				}
				attributeList = attributeList.AddAttributes(GetTypeConverterAttribute(propertySymbol.Type));
			}
			return attributeList;

		}

		/// <summary>
		/// Only string arrays map to a converter, StringArrayTypeConverter; any other type throws,
		/// so callers must first pass NeedsTypeConverterAttribute.
		/// </summary>
		private AttributeSyntax GetTypeConverterAttribute(ITypeSymbol propertyType)
		{
			if (IsStringArrayType(propertyType))
			{
				return GeneratorUtilities.ToAttribute(TypeConverterAttributeType, new ExpressionSyntax[]{
					SF.TypeOfExpression(StringArrayTypeConverterType)
				});
			}
			throw new InvalidOperationException("no type converter attribute is defined for this property type");
		}

		/// <summary>
		/// True for arrays of any rank whose element type is string.
		/// </summary>
		private bool IsStringArrayType(ITypeSymbol propertyType)
		{
			var arrayType = propertyType as IArrayTypeSymbol;
			if (arrayType != null && arrayType.ElementType.SpecialType == SpecialType.System_String)
			{
				return true;
			}
			return false;
		}

		private static readonly NameSyntax TypeConverterAttributeType = SF.QualifiedName(SF.QualifiedName(SF.IdentifierName("Xamarin"), SF.IdentifierName("Forms")),
					SF.IdentifierName("TypeConverterAttribute"));

		private static readonly NameSyntax StringArrayTypeConverterType
			= SF.QualifiedName(
					SF.QualifiedName(SF.IdentifierName("Infragistics"), SF.IdentifierName("XamarinForms")),
					SF.IdentifierName("StringArrayTypeConverter"));

		private bool NeedsTypeConverterAttribute(ITypeSymbol propertyType)
		{
			if (IsStringArrayType(propertyType))
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// Finds, in a syntax subtree, the right-hand side of the first assignment whose target
		/// binds to the given property or field. One instance per thread is reused because the
		/// field is ThreadStatic; GetAssignment sets the lookup state, visits, and clears it in
		/// finally so no symbols or generator stay referenced after the call.
		/// </summary>
		class DefaultValueHelper : CSharpSyntaxVisitor<ExpressionSyntax>
		{
			[ThreadStatic]
			private static DefaultValueHelper _instance;

			IPropertySymbol _property;
			IFieldSymbol _field;
			ApiGenerator _generator;
			internal static ExpressionSyntax GetAssignment(ApiGenerator generator, IPropertySymbol propertySymbol, IFieldSymbol fieldSymbol, SyntaxNode node)
			{
				if (_instance == null)
				{
					_instance = new DefaultValueHelper();
				}

				_instance._property = propertySymbol;
				_instance._field = fieldSymbol;
				_instance._generator = generator;

				try
				{
					return _instance.Visit(node);
				}
				finally
				{
					_instance._generator = null;
					_instance._field = null;
					_instance._property = null;
				}
			}

			/// <summary>
			/// A depth-first search in source order: each child is visited and the first non-null
			/// result wins; when nothing matches, the base default visit returns null.
			/// </summary>
			public override ExpressionSyntax DefaultVisit(SyntaxNode node)
			{
				if (node != null)
				{
					foreach (var child in node.ChildNodes())
					{
						var expressionCandidate = this.Visit(child);
						if (expressionCandidate != null)
							return expressionCandidate;
					}
				}
				return base.DefaultVisit(node);
			}


			/// <summary>
			/// The left side is bound through the semantic model, and symbol identity with the
			/// property or backing field decides a match; otherwise the base visit continues into
			/// the children, so an assignment nested in the right-hand side is still found.
			/// </summary>
			public override ExpressionSyntax VisitAssignmentExpression(AssignmentExpressionSyntax node)
			{
				var symbol = this._generator.GetSemanticModel(node.SyntaxTree).GetSymbolInfo(node.Left, this._generator.CancellationToken);

				if ((this._property != null && (object)symbol.Symbol == this._property)
					|| (this._field != null && (object)symbol.Symbol == this._field))
				{
					return node.Right;
				}

				return base.VisitAssignmentExpression(node);
			}
		}

		internal override bool IsXamarinFormsBuilder
		{
			get { return true; }
		}

		/// <summary>
		/// Wrapper types do not get the internal widget implementation; other types follow the base
		/// rule.
		/// </summary>
		protected override bool ShouldCreateIWidgetInternalImplementation(INamedTypeSymbol symbol)
		{
			if (IsXamarinFormsWrapperType(symbol))
				return false;

			return base.ShouldCreateIWidgetInternalImplementation(symbol);
		}

		/// <summary>
		/// A renderer is needed only for concrete wrapper types that IsWidgetElement accepts; null
		/// and abstract symbols return false first.
		/// </summary>
		internal bool NeedsRendererClass(INamedTypeSymbol symbol)
		{
			if (symbol == null || symbol.IsAbstract)
				return false;

			if (!IsXamarinFormsWrapperType(symbol))
				return false;

			if (!IsWidgetElement(symbol))
				return false;

			return true;
		}

		/// <summary>
		/// Named types are decided by the generator; a type parameter counts as a wrapper when any
		/// of its constraint types does, checked recursively; anything else, such as an array,
		/// returns false.
		/// </summary>
		internal bool IsXamarinFormsWrapperType(ITypeSymbol symbol)
		{
			var namedSymbol = symbol as INamedTypeSymbol;

			if (namedSymbol != null)
				return ((XamarinFormsApiGenerator)this.Generator).IsXamarinFormsWrapperType(namedSymbol);

			if (symbol is ITypeParameterSymbol)
			{
				foreach (var c in ((ITypeParameterSymbol)symbol).ConstraintTypes)
				{
					if (this.IsXamarinFormsWrapperType(c))
						return true;
				}
			}

			return false;
		}

		internal bool OwnsMediator(INamedTypeSymbol symbol)
		{
			return ((XamarinFormsApiGenerator)this.Generator).OwnsMediator(symbol);
		}

		internal string GetDependencyPropertyName(string propertyName, bool key)
		{
			return propertyName + (key ? "PropertyKey" : "Property");
		}

		/// <summary>
		/// Returns true for a TreatAsPX attribute, false for TreatAsNumber and null when nothing in
		/// the chain decides. TreatAsPX is checked first, so it wins if both are present. After the
		/// symbol's own attributes it checks, by kind, a method's return-type attributes, the
		/// same-named parameter of an overridden method, and the interfaces a property explicitly
		/// implements; then the overridden member, then implicitly implemented interface
		/// properties.
		/// </summary>
		internal Boolean? ShouldTreatAsPx(ISymbol symbol)
		{
			if (symbol == null)
				return null;

			var attribute = AttributeUtilities.GetAttribute(symbol.GetAttributes(), typeof(TreatAsPXAttribute).Name);
			if (attribute != null)
				return true;

			attribute = AttributeUtilities.GetAttribute(symbol.GetAttributes(), typeof(TreatAsNumberAttribute).Name);
			if (attribute != null)
				return false;

			switch (symbol.Kind)
			{
				case SymbolKind.NamedType:
					break;
				case SymbolKind.Method:
					var method = ((IMethodSymbol)symbol);
					attribute = AttributeUtilities.GetAttribute(method.GetReturnTypeAttributes(), typeof(TreatAsPXAttribute).Name);
					if (attribute != null)
						return true;

					attribute = AttributeUtilities.GetAttribute(method.GetReturnTypeAttributes(), typeof(TreatAsNumberAttribute).Name);
					if (attribute != null)
						return false;
					break;
				case SymbolKind.Parameter:
					// if this is an overriden member, we may be inside a parameter of the overriden method...
					// lookup and see if we have shouldtreatlikepx value as we get back up to property
					var param = (IParameterSymbol)symbol;
					var containingMethod = param.ContainingSymbol as IMethodSymbol;
					if (containingMethod != null && containingMethod.IsOverride)
					{
						var overriden = (IMethodSymbol)GeneratorUtilities.GetOverridenMember(containingMethod);
						if (overriden != null)
						{
							foreach (var p in overriden.Parameters)
							{
								// the names should match - this should be safe enough for our simplistic scenario.
								if (p.Name == param.Name)
								{
									return this.ShouldTreatAsPx(p);
								}
							}
						}
					}
					break;
				case SymbolKind.Property:
					var property = (IPropertySymbol)symbol;
					foreach (var p in property.ExplicitInterfaceImplementations)
					{
						var result = ShouldTreatAsPx(p);
						if (result != null)
							return result;
					}
					break;
			}

			// Recursion climbs the override chain, so an attribute on any ancestor declaration
			// applies, and the first definite answer ends the search.
			var overridenSymbol = GeneratorUtilities.GetOverridenMember(symbol);
			if (overridenSymbol != null)
				return ShouldTreatAsPx(overridenSymbol);

			// if the containing type has an interface for which this member is an implementation
			// check it for the attribute as well.
			if (symbol.ContainingType != null)
			{
				// Only the interfaces the containing type lists directly are searched, and only
				// their properties; a match needs the same name and
				// FindImplementationForInterfaceMember mapping back to this symbol.
				foreach (var containingTypeInterface in symbol.ContainingType.Interfaces)
				{
					var interfaceMembers = containingTypeInterface.GetMembers().OfType<IPropertySymbol>();
					foreach (var interfaceMember in interfaceMembers)
					{
						// if our names match and the member of our interface is an implementation this member refers to then go ahead and fall back to this
						if (symbol.Name == interfaceMember.Name
							&& symbol.Equals(symbol.ContainingType.FindImplementationForInterfaceMember(interfaceMember)))
						{
							var result = ShouldTreatAsPx(interfaceMember);
							if (result != null)
								return result;
						}
					}
				}
			}

			return null;
		}

		protected internal IEnumerable<ISymbol> GetImplementationMembers(INamedTypeSymbol symbol)
		{
			return this.GetImplementationMembers(symbol, this.Generator.ShouldIncludeMember);
		}

		/// <summary>
		/// A lazy iterator: nothing is inspected until enumeration, and each enumeration runs
		/// IsImplementationMember again, including its error logging. Non-wrapper types yield
		/// nothing.
		/// </summary>
		protected internal IEnumerable<ISymbol> GetImplementationMembers(INamedTypeSymbol symbol,
			Func<ISymbol, bool> shouldInclude)
		{
			if (this.IsXamarinFormsWrapperType(symbol))
			{
				foreach (var child in symbol.GetMembers())
				{
					if (shouldInclude(child) && this.IsImplementationMember(child))
					{
						yield return child;
					}
				}
			}
		}


		/// <summary>
		/// Builds the public parameter list and the matching argument list together, in the same
		/// order: out int count becomes the parameter out int count and the argument out count.
		/// Explicit defaults become literal default clauses through SyntaxGenerator, and params is
		/// kept.
		/// </summary>
		internal void GetParametersAndArguments(IMethodSymbol symbol, out ParameterListSyntax outerParameters, out ArgumentListSyntax innerArguments)
		{
			outerParameters = SF.ParameterList();
			innerArguments = SF.ArgumentList();

			foreach (var p in symbol.Parameters)
			{
				var parameter = GeneratorUtilities.ToParameter(p.Name, this.Generator.QualifiedRenameVisitor.Visit(p.Type));
				var refKindToken = GeneratorUtilities.ToToken(p.RefKind);
				var argument = SF.Argument(SF.IdentifierName(p.Name))
					.WithRefOrOutKeyword(refKindToken);

				if (p.HasExplicitDefaultValue)
				{
					parameter = parameter.WithDefault(SF.EqualsValueClause((ExpressionSyntax)this.Generator.SyntaxGenerator
						.LiteralExpression(p.ExplicitDefaultValue)));
				}

				if (p.IsParams)
				{
					parameter = parameter.AddModifiers(SF.Token(SyntaxKind.ParamsKeyword));
				}

				if (p.RefKind != RefKind.None)
				{
					parameter = parameter.AddModifiers(refKindToken);
				}


				outerParameters = outerParameters.AddParameters(parameter);
				innerArguments = innerArguments.AddArguments(argument);
			}
		}

		/// <summary>
		/// Conversion is needed when ShouldTreatAsPx returns true or, for members outside wrapper
		/// types, when GetPixelBasedType reports a pixel type other than Sp; Sp is logged as
		/// unexpected and left unconverted.
		/// </summary>
		protected override void GetPropertyAccessorExpressions(
			ISymbol fieldOrPropertySymbol,
			IGTypeSymbol internalPropertyType,
			SplitPropertyItem splitPropertyItem,
			ExpressionSyntax implementationAccess,
			ExpressionSyntax memberAccess,
			ExpressionSyntax setterValue,
			out ExpressionSyntax getter,
			out ExpressionSyntax setter)
		{

			var needsConversion = ShouldTreatAsPx(fieldOrPropertySymbol) == true;
			if (!needsConversion && !IsXamarinFormsWrapperType(fieldOrPropertySymbol.ContainingType))
			{
				var pixelType = this.Generator.GetPixelBasedType(fieldOrPropertySymbol, internalPropertyType, splitPropertyItem);
				if (pixelType != null)
				{
					if (pixelType.Value == PixelBasedType.Sp)
					{
						this.Generator.LogError(fieldOrPropertySymbol, "The api generator does not currently expect TreatAsSP for non-bindable properties");
					}
					else
					{
						needsConversion = true;
					}
				}
			}
			if (needsConversion)
			{
				// The incoming value passes through XFAPIConverter.ToPixelUnits before the base
				// builds the setter, and the built getter is wrapped in FromPixelUnits, so both
				// directions convert.
				setterValue = GeneratorUtilities.CreateMethodInvocation("ToPixelUnits", PlatformAPIConverterType, (ExpressionSyntax)setterValue);
			}
			base.GetPropertyAccessorExpressions(fieldOrPropertySymbol, internalPropertyType, splitPropertyItem, implementationAccess, memberAccess, setterValue, out getter, out setter);

			if (needsConversion && getter != null)
			{
				getter = GeneratorUtilities.CreateMethodInvocation("FromPixelUnits", PlatformAPIConverterType, getter);
			}
		}

		/// <summary>
		/// For Baz : Bar : Foo where Foo and Bar have implementation members, the result for Baz is
		/// Bar: the nearest ancestor, not counting Baz itself.
		/// </summary>
		internal INamedTypeSymbol GetBaseImplementationSymbol(INamedTypeSymbol symbol)
		{
			symbol = symbol.BaseType;
			while (symbol != null)
			{
				if (this.GetImplementationMembers(symbol).Any())
				{
					return symbol;
				}
				symbol = symbol.BaseType;
			}
			return null;
		}

		/// <summary>
		/// For the same Baz : Bar : Foo chain the result is Foo: the farthest type with
		/// implementation members, counting the starting type itself.
		/// </summary>
		internal INamedTypeSymbol GetRootImplementationSymbol(INamedTypeSymbol symbol)
		{
			INamedTypeSymbol ret = null;
			while (symbol != null)
			{
				if (this.GetImplementationMembers(symbol).Any())
				{
					ret = symbol;
				}
				symbol = symbol.BaseType;
			}

			return ret;
		}

		internal string GetImplementationInterfaceName(INamedTypeSymbol symbol)
		{
			// Foo becomes IFooImplementation, using the generated type name from GetTypeInfo
			// rather than the symbol name.
			return "I" + this.Generator.GetTypeInfo(symbol).Name + "Implementation";
		}

		/// <summary>
		/// For wrapper types the static constructor first calls the registration init method on the
		/// assembly's uniquely named XfRendererExternalObjectRegistration class in
		/// DefaultNamespace, then gets the base statements.
		/// </summary>
		internal override void GetStaticCtorStatements(INamedTypeSymbol symbol, List<StatementSyntax> statements)
		{
			if (this.IsXamarinFormsWrapperType(symbol))
			{
				var expr = GeneratorUtilities.CreateMethodInvocation(
					ExternalObjectRegistrationInitMethodName,
					GeneratorUtilities.GetNamedType(
						AttributeUtilities.GetUniqueAssemblyClassName(this.Generator.Compilation.Assembly,
							"XfRendererExternalObjectRegistration"), DefaultNamespace));

				statements.Add(GeneratorUtilities.ToStatement(expr));
			}

			base.GetStaticCtorStatements(symbol, statements);
		}

		/// <summary>
		/// Static members are excluded. An event qualifies when its delegate returns void, has
		/// exactly two parameters and is not an INPC event; other delegate shapes are logged and
		/// excluded. Among methods only ordinary ones qualify, so constructors, accessors and
		/// operators do not, and any other member kind returns false.
		/// </summary>
		private bool IsImplementationMember(ISymbol member)
		{
			if (member.IsStatic)
				return false;

			switch (member.Kind)
			{
				case SymbolKind.Event:
					{
						var evt = (IEventSymbol)member;
						var invokeMethod = ((INamedTypeSymbol)evt.Type).DelegateInvokeMethod;
						if (!invokeMethod.ReturnsVoid)
						{
							this.Generator.LogError(member, "Events with non-void return parameters are not currently supported for Xamarin Forms generation.");
						}
						else if (invokeMethod.Parameters.Count() != 2)
						{
							this.Generator.LogError(member, "Only events 2 parameters are not currently supported for Xamarin Forms generation.");
						}
						else
						{
							// unlike WPF, both external events and internal events can be handled in a common way.
							// we need to update any related bindable values if we receive an PropertyChanged event.
							if (this.Generator.IsINPCEvent(evt))
								return false; // exeuting this code is slow. We now execute it on the back end instead via On<PropertyName>Changed events instead.

							return true;
						}
					}
					break;
				case SymbolKind.Method:
					{
						var method = (IMethodSymbol)member;

						switch (method.MethodKind)
						{
							case MethodKind.Ordinary:
								return true;
						}
					}
					break;
			}
			return false;
		}
	}
}
