/*
 * Builds Windows Forms specific wrapper code from Roslyn symbols on top of the shared type
 * builder. It adds designer attributes (hidden, localized category and description, content
 * serialization) to generated members. Licensed types get a license field, attributes, About and
 * License properties and a guarded license check in the constructor. Brush and style properties
 * get backing-field accessors, and style properties also get a change sink and a DisposeStyles
 * method. For types carrying the event-manager attribute, event ids are gathered in _eventIds
 * while the type is built, and CreateEventManager then emits an id enum, a group enum and a
 * manager class whose state every OnXXX body consults through a generated RaiseEvent. Property
 * change id work is handed to a WinFormPropertyChangeIdBuilder that is replaced at the start of
 * each run and asked to emit its enums after all types.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.Simplification;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Infragistics.ApiGenerator
{
	internal class WinFormTypeBuilder : TypeBuilder
	{
		/// <summary>
		/// Marker attributes are matched by class name on the source symbols. Each name comes from
		/// typeof on the attribute type, so a lookup always uses the exact class name.
		/// </summary>
		private static readonly string EventManagerAttribName = typeof(System.Runtime.CompilerServices.WFWidgetEventManagerAttribute).Name;
		private static readonly string EventManagerGroupAttribName = typeof(System.Runtime.CompilerServices.WFWidgetEventManagerGroupAttribute).Name;
		private static readonly string DesignTimeHiddenAttribName = typeof(System.Runtime.CompilerServices.WFWidgetDesignTimeHiddenAttribute).Name;
		private static readonly string CategoryAttribName = typeof(System.Runtime.CompilerServices.WFWidgetCategoryAttribute).Name;
		private static readonly string IncludeDescriptionAttribName = typeof(System.Runtime.CompilerServices.WfWidgetDescriptionAttribute).Name;
		private static readonly string DesignTimeContentAttribName = typeof(System.Runtime.CompilerServices.WFWidgetDesignTimeContentAttribute).Name;


		private static readonly TypeSyntax UltraControlBaseType = SyntaxFactory.QualifiedName(
			SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("Infragistics"), SyntaxFactory.IdentifierName("Win")),
																   SyntaxFactory.IdentifierName("UltraControlBase"));

		/// <summary>
		/// Base class of every generated per-control event manager class. That base supplies the
		/// int-based IsEnabled, SetEnabled, InProgress and in-progress counting members the
		/// generated wrappers call.
		/// </summary>
		private static readonly TypeSyntax EventManagerBaseType = SyntaxFactory.QualifiedName(
			SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("Infragistics"), SyntaxFactory.IdentifierName("Shared")),
																 SyntaxFactory.IdentifierName("EventManagerBase"));

		/// <summary>
		/// Identifiers written into generated code. RaiseEvent and EventManager are members emitted
		/// on the control. The two InProgress names serve twice: as the generated internal wrappers
		/// taking the id enum, and as the base-class methods those wrappers forward to. AllEvents
		/// is always the first member of the group enum, and _eventManager is the field behind
		/// EventManager.
		/// </summary>
		private const string RaiseEventManagerMethodName = "RaiseEvent";
		private const string EventManagerPropertyName = "EventManager";
		private const string InternalIncrementInProgressEvent = "IncrementInProgress";
		private const string InternalDecrementInProgressEvent = "DecrementInProgress";
		private const string AllEventsGroupName = "AllEvents";
		private const string EventManagerFieldName = "_eventManager";

		/// <summary>
		/// Collects property change ids across types. OnBeforeCreateTypes replaces it so each run
		/// starts empty, and OnAfterCreateTypes asks it to add its enums.
		/// </summary>
		private WinFormPropertyChangeIdBuilder _propChangeBuilder;

		/// <summary>
		/// One name shared by the license field declaration, the constructor assignment and the
		/// explicit IUltraLicensedComponent.License getter, so all three must agree.
		/// </summary>
		private const string LicenseField = "license";

		private static readonly NameSyntax BrowsableAttributeType = SyntaxFactory.QualifiedName(
			SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("System"), SyntaxFactory.IdentifierName("ComponentModel")),
																   SyntaxFactory.IdentifierName("Browsable"));

		/// <summary>
		/// Same qualified name as DesignerSerializationVisibilityType below. This NameSyntax form
		/// is used as the attribute name, while the TypeSyntax form is the receiver when accessing
		/// the Hidden or Content enum members.
		/// </summary>
		private static readonly NameSyntax DesignerSerializationVisibilityAttributeType = SyntaxFactory.QualifiedName(
			SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("System"), SyntaxFactory.IdentifierName("ComponentModel")),
																   SyntaxFactory.IdentifierName("DesignerSerializationVisibility"));

		private static readonly TypeSyntax DesignerSerializationVisibilityType = SyntaxFactory.QualifiedName(
																					SyntaxFactory.QualifiedName(SyntaxFactory.IdentifierName("System"), SyntaxFactory.IdentifierName("ComponentModel")),
																										   SyntaxFactory.IdentifierName("DesignerSerializationVisibility"));

		/// <summary>
		/// Attribute and type names parsed from full text. They are used for the About property and
		/// the license provider attribute that InitializeTypeDefinition generates on licensed
		/// types.
		/// </summary>
		private static readonly NameSyntax LicenseProviderAttributeType = SyntaxFactory.ParseName("System.ComponentModel.LicenseProviderAttribute", consumeFullText: true);

		private static readonly NameSyntax DesignTimeOnlyAttributeType = SyntaxFactory.ParseName("System.ComponentModel.DesignOnlyAttribute", consumeFullText: true);

		private static readonly NameSyntax EditorBrowsableAttributeType =SyntaxFactory.ParseName("System.ComponentModel.EditorBrowsableAttribute", consumeFullText: true);


		private static readonly TypeSyntax EditorBrowsableStateType = SyntaxFactory.ParseTypeName("System.ComponentModel.EditorBrowsableState", consumeFullText: true);

		private static readonly NameSyntax ParenthesizePropertyNameAttributeType = SyntaxFactory.ParseName("System.ComponentModel.ParenthesizePropertyNameAttribute", consumeFullText: true);

		/// <summary>
		/// The Editor attribute pairs an editor type with UITypeEditor. Here that pairing is used
		/// to attach the about dialog editor to the generated About property.
		/// </summary>
		internal static readonly NameSyntax EditorAttributeType = SyntaxFactory.ParseName("System.ComponentModel.EditorAttribute", consumeFullText: true);

		internal static readonly TypeSyntax UITypeEditorType = SyntaxFactory.ParseTypeName("System.Drawing.Design.UITypeEditor", consumeFullText: true);

		/// <summary>
		/// Maps each event to the enum member that will identify it, plus a sort weight. Weights
		/// are 0 for the path gesture events, 10 for touch gestures and 1000 for the control's own
		/// events. CreateEventManager orders members by weight, then name, and the enum has no
		/// explicit values. So MouseEnterElement gets 0, MouseLeaveElement 1, the nine gesture
		/// events 2 to 10 in alphabetical order, and the control's own events follow. Cleared
		/// before and after each type.
		/// </summary>
		private Dictionary<IEventSymbol, Tuple<EnumMemberDeclarationSyntax, int>> _eventIds = new Dictionary<IEventSymbol, Tuple<EnumMemberDeclarationSyntax, int>>();

		/// <summary>
		/// Style properties whose accessors subscribe a change sink, with their split item. Filled
		/// by InitializePropertyAccessors, then read, sorted and cleared by
		/// InitializeTypeDefinition to build DisposeStyles.
		/// </summary>
		private readonly List<Tuple<IPropertySymbol, SplitPropertyItem>>
			_stylePropertiesForDispose = new List<Tuple<IPropertySymbol, SplitPropertyItem>>();


		internal WinFormTypeBuilder( WinFormApiGenerator generator ): base( generator )
		{
			// Builder for the constructor call. OnBeforeCreateTypes swaps in a fresh one before
			// types are generated.
			_propChangeBuilder = new WinFormPropertyChangeIdBuilder(this);
		}

		/// <summary>
		/// Adds WinForms designer attributes after the base attributes. A member marked design-time
		/// hidden gets only Browsable(false) plus hidden serialization. Otherwise it may get a
		/// localized category and, for an unsplit property, content serialization.
		/// </summary>
		protected override T AddAdditionalAttributes<T>(
			ISymbol originalMemberSymbol, string newMemberName, T node, SplitPropertyItem splitPropertyItem = null)
		{
			node = base.AddAdditionalAttributes(
															 originalMemberSymbol, newMemberName, node, splitPropertyItem);

			if ( AttributeUtilities.GetAttribute( originalMemberSymbol.GetAttributes(),
				DesignTimeHiddenAttribName ) != null )
			{
				// The hidden branch skips category and content handling entirely, so the two never
				// appear together on one member.
				node = (T)GeneratorUtilities.AddAttributeLists(
						node, CreateDesignTimeHiddenAttributes());
			}
			else
			{
				var categoryAttrib = AttributeUtilities.GetAttribute( originalMemberSymbol.GetAttributes(),
				CategoryAttribName );
				if (categoryAttrib != null)
				{
					// The category text is the attribute's first constructor argument.
					// CreateCategoryAttribute turns it into a resource key.
					var category = GeneratorUtilities.GetString(categoryAttrib.ConstructorArguments[0]);

					node = (T)GeneratorUtilities.AddAttributeLists(node, CreateCategoryAttribute(category));
				}

				// Split properties never get content serialization here. For an ordinary property,
				// the marker may sit either on the property or on its type; the ?? tries the
				// property first.
				if ( splitPropertyItem == null &&
					originalMemberSymbol.Kind == SymbolKind.Property )
				{
					var propertySymbol = (IPropertySymbol)originalMemberSymbol;

					if ( ( AttributeUtilities.GetAttribute(
						propertySymbol.GetAttributes(), DesignTimeContentAttribName ) ?? AttributeUtilities.GetAttribute(
						propertySymbol.Type.GetAttributes(), DesignTimeContentAttribName ) ) != null )
					{
						node = (T)GeneratorUtilities.AddAttributeLists(
							node, GeneratorUtilities.ToAttributeList( DesignerSerializationVisibilityAttributeType,
							SyntaxFactory.MemberAccessExpression( SyntaxKind.SimpleMemberAccessExpression,
								DesignerSerializationVisibilityType, SyntaxFactory.IdentifierName( "Content" ) ) ) );
					}
				}
			}

			return node;
		}

		/// <summary>
		/// Generates an override of one base-class OnXXX method for a control with an event
		/// manager, so that a base event is filtered like the control's own events. It needs
		/// exactly one event and exactly one OnXXX method of that name on the base type, and
		/// otherwise logs an error and adds nothing. The id is recorded before the parameter check,
		/// so an OnXXX with a parameter count other than one still yields an enum member but no
		/// override.
		/// </summary>
		private void AddBaseClassEventManagerMembers(
			INamedTypeSymbol typeSymbol, TypeDefinition typeDefinition,
			bool includeInternalModifier, string eventName, int eventGroupingIndex, INamedTypeSymbol derivedTypeSymbol )
		{
			var events = typeSymbol.GetMembers(eventName).OfType<IEventSymbol>();

			if (events.Count() != 1)
			{
				Generator.LogError(
					 string.Format("There should be exactly 1 event declared for '{0}' event of the '{1}' type.", eventName, typeSymbol.Name));
				return;
			}

			var onEventMethods = typeSymbol.GetMembers( "On" + eventName ).OfType<IMethodSymbol>();

			if (onEventMethods.Count() != 1)
			{
				Generator.LogError(
					 string.Format("There should be 1 OnXXX method to override for '{0}' event of the '{1}' type.", eventName, typeSymbol.Name));
				return;
			}

			// The event symbol itself becomes the _eventIds key, and it is the target of the cref
			// in the doc comment.
			var itemSymbol = events.First();

			var eventIdDeclarations =
						DocumentCommentUtilities.CreateSingleLineComment(
							DocumentCommentUtilities.CreateLiteral("Used to identify the "),
							DocumentCommentUtilities.CreateSee(SyntaxFactory.NameMemberCref(Generator.QualifiedRenameVisitor.Visit(itemSymbol))),
							DocumentCommentUtilities.CreateLiteral(" event for a "),
							DocumentCommentUtilities.CreateSee(SyntaxFactory.NameMemberCref(Generator.QualifiedRenameVisitor.Visit(derivedTypeSymbol))),
							DocumentCommentUtilities.CreateLiteral(".")
							);

			// The enum member is named after the base event, for example PanGesture. Its doc
			// comment links the event and the derived control.
			var eventIdDecl = SyntaxFactory.EnumMemberDeclaration(eventName)
				.WithLeadingTrivia(SyntaxFactory.Trivia(eventIdDeclarations));

			// The indexer overwrites any earlier entry, so registering the same event twice keeps
			// the last grouping weight.
			_eventIds[itemSymbol] = Tuple.Create(eventIdDecl, eventGroupingIndex);

			var onEventMethodSymbol = onEventMethods.First();

			if (onEventMethodSymbol.Parameters.Count() != 1)
			{
				Generator.LogError(
					 string.Format("There should be 1 parameter - the event args - for the OnXXX method for the '{0}' event of the '{1}' type.",
					 eventName, typeSymbol.Name));

				return;
			}

			// Get the name of the event args parameter.
			var eventArgsParameterName = onEventMethodSymbol.Parameters[0].Name;

			// Keeps the base method's return type. A void OnXXX maps to the shared void type
			// syntax instead of a visited return type.
			var methodReturnType = onEventMethodSymbol.ReturnsVoid
				? GeneratorUtilities.Void
				: Generator.QualifiedRenameVisitor.Visit(onEventMethodSymbol.ReturnType);

			// The generated override keeps the base accessibility plus override. Its body is
			// this.RaiseEvent(XEventIds.Name, args, tempArgs => OnXXX(tempArgs)), so the base
			// behaviour runs only when RaiseEvent lets it through.
			var onEventMethod = SyntaxFactory.MethodDeclaration(methodReturnType, onEventMethodSymbol.Name)
						.WithModifiers(GeneratorUtilities.GetModifierTokenLists(onEventMethodSymbol.DeclaredAccessibility).Add(SyntaxFactory.Token(SyntaxKind.OverrideKeyword)))

						// Takes the event args as a parameter.
						.WithParameterList(
							GeneratorUtilities.ToParameterList(eventArgsParameterName,
								Generator.QualifiedRenameVisitor.Visit(onEventMethodSymbol.Parameters[0].Type)))

						.WithBody(
							SyntaxFactory.Block(
							GeneratorUtilities.CreateThisOrBaseMethodInvocation(
									RaiseEventManagerMethodName, true,
									GeneratorUtilities.ToArgumentList(
										SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
											SyntaxFactory.IdentifierName(GetEventIdEnumName(derivedTypeSymbol)), SyntaxFactory.IdentifierName(eventName)),
											SyntaxFactory.IdentifierName(eventArgsParameterName),
										// tempArgs => OnXXX(tempArgs)
										SyntaxFactory.ParenthesizedLambdaExpression(GeneratorUtilities.ToParameterList("tempArgs"),
											SyntaxFactory.Block(
												GeneratorUtilities.CreateThisOrBaseMethodInvocation(
													onEventMethodSymbol.Name, false,
													GeneratorUtilities.ToArgumentList(
														SyntaxFactory.IdentifierName("tempArgs")))
											)
									)))))
				.WithLeadingTrivia(SyntaxFactory.Trivia(
					DocumentCommentUtilities.AddParam(
						DocumentCommentUtilities.CreateSingleLineComment(
							DocumentCommentUtilities.CreateLiteral("Used to invoke the "),
							DocumentCommentUtilities.CreateSee(SyntaxFactory.NameMemberCref(Generator.QualifiedRenameVisitor.Visit(itemSymbol))),
							DocumentCommentUtilities.CreateLiteral(" event.")
							),
					eventArgsParameterName, new XmlNodeSyntax[]
					{
						DocumentCommentUtilities.CreateLiteral("Provides information for the event")
					}
					)));

			// The method is keyed by the OnXXX name in the type definition's method list.
			typeDefinition.Methods.Add(
				new MemberDeclarationItem(onEventMethodSymbol.Name, onEventMethod));
		}

		/// <summary>
		/// Adds the control-side event manager plumbing: the private RaiseEvent&lt;TArgs&gt;
		/// helper, a readonly _eventManager field created inline, and a public EventManager
		/// property hidden from the designer. The attribute's constructor arguments 1 to 3 then
		/// decide which base-class events are routed through the manager as well. Argument 0, a
		/// prefix, is read through GetEventIdEnumName.
		/// </summary>
		private void AddEventManagerMembers(
			INamedTypeSymbol symbol, TypeDefinition definition, AttributeData eventManagerAttrib)
		{
			definition.Methods.Add(
				new MemberDeclarationItem(
				RaiseEventManagerMethodName,
				CreateRaiseEventMethod( symbol, GetEventIdEnumName( symbol ))));

			// For a type whose type info name is MyControl, this yields MyControlEventManager.
			// CreateEventManager computes the same name for the class it emits.
			string eventManagerName = GetEventManagerClassName( symbol );

			var eventManagerField = SyntaxFactory.FieldDeclaration(
				SyntaxFactory.VariableDeclaration( SyntaxFactory.IdentifierName( eventManagerName ) )
					.WithVariables( SyntaxFactory.SingletonSeparatedList( SyntaxFactory.VariableDeclarator(
						EventManagerFieldName ) .WithInitializer( SyntaxFactory.EqualsValueClause(
							SyntaxFactory.ObjectCreationExpression( SyntaxFactory.IdentifierName( eventManagerName ) )
								.WithArgumentList( SyntaxFactory.ArgumentList() ) ) ) ) ) )
					.WithModifiers( GeneratorUtilities.PrivateReadOnlyTokenList );

			// Inserted at index 0 so the manager field comes before the other fields in the
			// generated class.
			definition.Fields.Insert(
				0,
				new MemberDeclarationItem( EventManagerFieldName, eventManagerField ) );

			// EventManager is a getter only: it returns the field, so the manager instance lives
			// as long as the control.
			var eventManagerProperty = SyntaxFactory.PropertyDeclaration(
				SyntaxFactory.IdentifierName( eventManagerName ), EventManagerPropertyName )
					.WithModifiers( GeneratorUtilities.PublicTokenList )
					.WithAccessorList(
					GeneratorUtilities.CreatePropertyAccessors(
								SyntaxFactory.Block( SyntaxFactory.ReturnStatement(
									SyntaxFactory.IdentifierName( EventManagerFieldName ) ) ) ) )
					.WithAttributeLists(
						SyntaxFactory.List( CreateDesignTimeHiddenAttributes() ) )
					.WithLeadingTrivia(
						SyntaxFactory.Trivia( DocumentCommentUtilities.CreateSingleLineComment(
							DocumentCommentUtilities.CreateLiteral( "The object that enables, disables and controls firing of " ),
							DocumentCommentUtilities.CreateSee( SyntaxFactory.NameMemberCref( Generator.QualifiedRenameVisitor.Visit( symbol ) ) ),
							DocumentCommentUtilities.CreateLiteral( " specific events." ) ) ) );

			definition.Properties.Add(
				new MemberDeclarationItem(EventManagerPropertyName, eventManagerProperty));

			// Each flag is compared with true, so any result other than true counts as false.
			bool includeInternalModifier = GeneratorUtilities.GetBool(eventManagerAttrib.ConstructorArguments[1]) == true,
				generatePathGestureHandling = GeneratorUtilities.GetBool(eventManagerAttrib.ConstructorArguments[2]) == true,
				generateGestures = GeneratorUtilities.GetBool(eventManagerAttrib.ConstructorArguments[3]) == true;
			
			// Both optional event sets come from UltraControlBase, so its symbol is needed only
			// when at least one flag is on.
			if (generatePathGestureHandling ||
				generateGestures)
			{
				// GetTypeByMetadataName returns null when the type cannot be resolved from the
				// compilation. In that case, an error is logged and no base events are added.
				var ultraControlBaseSymbol = Generator.Compilation.GetTypeByMetadataName("Infragistics.Win.UltraControlBase");

				if ( null == ultraControlBaseSymbol )
				{
					Generator.LogError( "Unable to obtain a symbol for the UltraControlBase type. The containing assembly may not be referenced by the project being processed." );
					return;
				}

				// Path gesture events get weight 0, so they take the lowest enum values ahead of
				// the gesture events and the control's own events.
				if (generatePathGestureHandling)
				{
					AddBaseClassEventManagerMembers( ultraControlBaseSymbol, definition, includeInternalModifier, "MouseEnterElement", 0, symbol );
					AddBaseClassEventManagerMembers( ultraControlBaseSymbol, definition, includeInternalModifier, "MouseLeaveElement", 0, symbol );
				}

				// The nine gesture events share weight 10. Within that weight they are ordered by
				// name in the id enum, not in the order listed here.
				if (generateGestures)
				{
					AddBaseClassEventManagerMembers( ultraControlBaseSymbol, definition, includeInternalModifier, "GestureQueryStatus", 10, symbol );
					AddBaseClassEventManagerMembers( ultraControlBaseSymbol, definition, includeInternalModifier, "GestureStarting", 10, symbol );
					AddBaseClassEventManagerMembers( ultraControlBaseSymbol, definition, includeInternalModifier, "PanGesture", 10, symbol );
					AddBaseClassEventManagerMembers( ultraControlBaseSymbol, definition, includeInternalModifier, "ZoomGesture", 10, symbol );
					AddBaseClassEventManagerMembers( ultraControlBaseSymbol, definition, includeInternalModifier, "RotateGesture", 10, symbol );
					AddBaseClassEventManagerMembers( ultraControlBaseSymbol, definition, includeInternalModifier, "PressAndTapGesture", 10, symbol );
					AddBaseClassEventManagerMembers( ultraControlBaseSymbol, definition, includeInternalModifier, "TwoFingerTapGesture", 10, symbol );
					AddBaseClassEventManagerMembers( ultraControlBaseSymbol, definition, includeInternalModifier, "PressAndHoldGesture", 10, symbol );
					AddBaseClassEventManagerMembers( ultraControlBaseSymbol, definition, includeInternalModifier, "GestureCompleted", 10, symbol );
				}
			}
		}

		/// <summary>
		/// The base statements come first, then the property change id builder appends its own to
		/// the same list.
		/// </summary>
		internal override void AddFlattenedPropertyChangeStatements(
			IPropertySymbol property, MemberAccessExpressionSyntax memberAccessExpressionSyntax,
			List<StatementSyntax> propChangeMethodStatements)
		{
			base.AddFlattenedPropertyChangeStatements(
						 property, memberAccessExpressionSyntax, propChangeMethodStatements);

			_propChangeBuilder.AddFlattenedPropertyChangeStatements(
					 property, memberAccessExpressionSyntax, propChangeMethodStatements);
		}

		/// <summary>
		/// Extends the primary constructor. The base and the property change id builder add
		/// statements first; for a licensed type, a license check is then put in front of all of
		/// them.
		/// </summary>
		protected override void AddPrimaryClassConstructorStatements( List<StatementSyntax> statements, INamedTypeSymbol symbol,
			bool isBaseConstructor, ExpressionSyntax implementationField, ExpressionSyntax implementationFieldValue )
		{
			base.AddPrimaryClassConstructorStatements( statements, symbol,
				isBaseConstructor, implementationField, implementationFieldValue );

			_propChangeBuilder.AddPrimaryClassConstructorStatements

				( statements, symbol, isBaseConstructor );

			if ( Generator.GetTypeInfo( symbol ).IsLicensed )
			{
				// Index 0 makes the license check the first statement. The generated block is a
				// try that sets this.license from LicenseManager.Validate(typeof(Type), this) cast
				// with as to the generator's license type. Only FileNotFoundException is caught
				// and ignored; any other exception from Validate leaves the constructor.
				statements.Insert( 0,
					SyntaxFactory.TryStatement()
						.WithBlock(
							// this.license = LicenseManager.Validate( typeof( Control ), this ) as License;
							SyntaxFactory.Block( SyntaxFactory.ExpressionStatement(
								GeneratorUtilities.Assign(
									GeneratorUtilities.CreateThisOrBaseMemberAccess( LicenseField, true ),
									GeneratorUtilities.As(
										GeneratorUtilities.CreateMethodInvocation( "Validate",
											SyntaxFactory.ParseName( "System.ComponentModel.LicenseManager", consumeFullText: true ),
											SyntaxFactory.TypeOfExpression( Generator.QualifiedRenameVisitor.Visit( symbol ) ),
												SyntaxFactory.ThisExpression() ), Generator.UltraLicenseType ) ) ) ) )
						.WithCatches(
							// catch( FileNotFoundException ) {}
							SyntaxFactory.SingletonList( SyntaxFactory.CatchClause()
								.WithDeclaration( SyntaxFactory.CatchDeclaration(
									SyntaxFactory.ParseTypeName( "System.IO.FileNotFoundException", consumeFullText: true ) ) ) ) ) );
			}
		}

		/// <summary>
		/// Registers the category text under an LC_ key and returns the localized category
		/// attribute that refers to it. For example, "Design" stores Resources["LC_Design"] =
		/// "Design" and yields an attribute with argument "LC_Design". Repeated categories write
		/// the same key and value again.
		/// </summary>
		private AttributeListSyntax CreateCategoryAttribute(
			string category )
		{
			var key = "LC_" + category;

			this.Resources[key] = category;

			return GeneratorUtilities.ToAttributeList(
					Generator.LocalizedCategoryAttributeType, GeneratorUtilities.CreateLiteralExpression(key));
		}


		/// <summary>
		/// Chooses whether a member gets a localized description. A design-time hidden member needs
		/// the include-description marker on itself. Any other member is checked through
		/// GetInheritedAttribute. When no marker is found, or its first argument is false, null is
		/// returned instead of an attribute list.
		/// </summary>
		protected override AttributeListSyntax CreateDescriptionAttribute(
			ISymbol originalMemberSymbol, string newMemberName, string description)
		{
			if ( AttributeUtilities.GetAttribute( originalMemberSymbol.GetAttributes(),
				DesignTimeHiddenAttribName ) != null )
			{
				if ( !ShouldIncludeDescription(
					 AttributeUtilities.GetAttribute( originalMemberSymbol.GetAttributes(), IncludeDescriptionAttribName ) ) )
				{
					return null;
				}
			}
			else if ( !ShouldIncludeDescription(
				 AttributeUtilities.GetInheritedAttribute(
					 originalMemberSymbol, IncludeDescriptionAttribName ) ) )
			{
				return null;
			}

			// The letter becomes part of the resource key: P for properties, E for events, X for
			// anything else.
			var memberType = originalMemberSymbol is IPropertySymbol ? "P"
				: originalMemberSymbol is IEventSymbol ? "E" : "X";

			return CreateDescriptionAttribute(originalMemberSymbol.ContainingType, newMemberName, description, memberType);
		}

		/// <summary>
		/// Stores the description under a key built from the renamed containing type, the member
		/// kind letter and the new member name. For example, type MyControl and property About give
		/// "LD_MyControl_P_About". It returns the localized description attribute with that key.
		/// The same key overwrites the earlier resource value.
		/// </summary>
		private AttributeListSyntax CreateDescriptionAttribute(
			INamedTypeSymbol containingType, string newMemberName, string description, string memberType = "P" )
		{
			var key = string.Format( "LD_{0}_{1}_{2}",
				Generator.UnqualifiedRenameVisitor.Visit( containingType ), memberType, newMemberName );

			this.Resources[key] = description;

			return SyntaxFactory.AttributeList(
				SyntaxFactory.SingletonSeparatedList(
					SyntaxFactory.Attribute(
						Generator.LocalizedDescriptionAttributeType,
						SyntaxFactory.AttributeArgumentList(
							SyntaxFactory.SingletonSeparatedList(
								SyntaxFactory.AttributeArgument(
									SyntaxFactory.LiteralExpression(
										SyntaxKind.StringLiteralExpression, SyntaxFactory.Literal(key))))))));
		}

		/// <summary>
		/// Emits the three public types for a control with an event manager: the
		/// &lt;prefix&gt;EventIds enum, the &lt;prefix&gt;EventGroups enum and the
		/// &lt;TypeName&gt;EventManager class. All three are built from the ids gathered in
		/// _eventIds. The id order fixes the enum values, and the group arrays and the base
		/// constructor count depend on it.
		/// </summary>
		private void CreateEventManager(
			CompilationBuilder builder, INamedTypeSymbol symbol, string @namespace, AttributeData eventManagerAttrib)
		{
			// Ordering by weight, then by generated member name, gives the enum members their
			// implicit values. For example, weights 0, 0, 1000 with names MouseLeaveElement,
			// MouseEnterElement, Click come out as MouseEnterElement=0, MouseLeaveElement=1,
			// Click=2.
			var sortedEvents = _eventIds.ToList().OrderBy(p => p.Value.Item2).ThenBy(p => ((SimpleNameSyntax)Generator.GetMemberName(p.Key)).Identifier.ValueText).ToList();

			foreach (var pair in sortedEvents)
			{
				// A non-empty #if condition from GetIfDef marks a conditional event. Each one is
				// logged as an error, and generation carries on.
				var isDynamic = !string.IsNullOrEmpty(Generator.GetIfDef(pair.Key));

				// Conditional events are not supported.
				if ( isDynamic )
				{
					Generator.LogError( pair.Key, "The API Generator doesn't currently support conditional events." );
				}
			}

			// Declarations taken in sorted order. Their count, for example 11, is later passed as
			// base(11) by the manager's constructor.
			var enumIdDecls = sortedEvents.Select(p => p.Value.Item1).ToList();

			string eventManagerName = GetEventManagerClassName( symbol );

			string eventIdEnumName = GetEventIdEnumName( symbol );

			// Starts at 1 so the first member's doc comment opens the enum body. Every later
			// member gets a line break before its doc comment.
			for (int i = 1; i < enumIdDecls.Count; i++)
				enumIdDecls[i] = enumIdDecls[i].InsertLeadingTrivia(SyntaxFactory.CarriageReturnLineFeed);

			var idEnum = SyntaxFactory.EnumDeclaration(eventIdEnumName)
						.WithModifiers(GeneratorUtilities.PublicTokenList)
						.WithMembers(SyntaxFactory.SeparatedList<EnumMemberDeclarationSyntax>(enumIdDecls))
				.WithLeadingTrivia(SyntaxFactory.Trivia(DocumentCommentUtilities.AddSeeAlso(
					DocumentCommentUtilities.AddSeeAlso(
						// Enumerations that uniquely identify the control's events.
						DocumentCommentUtilities.CreateSingleLineComment(
							DocumentCommentUtilities.CreateLiteral("Enumerations that uniquely identify the "),
							DocumentCommentUtilities.CreateSee( SyntaxFactory.NameMemberCref( Generator.QualifiedRenameVisitor.Visit( symbol ) ) ),
							DocumentCommentUtilities.CreateLiteral( " events." )),
						// <seealso cref="Control.EventManager" />
						SyntaxFactory.QualifiedCref(
							Generator.QualifiedRenameVisitor.Visit( symbol ),
							SyntaxFactory.NameMemberCref(
								SyntaxFactory.IdentifierName( EventManagerPropertyName ) ) ) ),
					// <seealso cref="ControlEventManager" />
					SyntaxFactory.NameMemberCref(
						SyntaxFactory.IdentifierName( eventManagerName ) ) ) ) );

			// The id enum is added as a main public type in the control's namespace.
			builder.AddType( @namespace, idEnum, GeneratedTypeKind.MainPublicType );

			// Create an identifier enum for the event groupings.
			var groupedEvents = new Dictionary<string, List<string>>();

			// Iterate though each event and add the event to the matching group.
			foreach ( var idPair in _eventIds )
			{
				// Get all group attributes on the event itself.
				foreach ( var groupAttribute in AttributeUtilities.GetAttributes( idPair.Key.GetAttributes(), EventManagerGroupAttribName ) )
				{
					// The group name is the first constructor argument of each group attribute. An
					// event with several group attributes is listed in each of those groups.
					var group = GeneratorUtilities.GetString(groupAttribute.ConstructorArguments[0]);
						
					if (!groupedEvents.TryGetValue(group, out var list))
					{
						groupedEvents[group] = list = new List<string>();
					}

					// There are no conditional event here, so just use the base name.
					list.Add( ((SimpleNameSyntax)Generator.GetMemberName( idPair.Key )).Identifier.ValueText);
				}
			}

			// Create an enumeration for the grouping.
			var enumGroupName = GeneratorUtilities.GetString(eventManagerAttrib.ConstructorArguments[0]) + "EventGroups";

			// Sorting and then inserting AllEvents at 0 gives AllEvents the value 0, followed by
			// the named groups in alphabetical order.
			var sortedGroupNames = groupedEvents.Keys.ToList();
			sortedGroupNames.Sort();

			// Add a specific group for all events.
			sortedGroupNames.Insert( 0, AllEventsGroupName );

			// Create syntax entries for our event groups.
			var enumGroupDecls = sortedGroupNames.Select( s =>
						SyntaxFactory.EnumMemberDeclaration( s )
							.WithLeadingTrivia( SyntaxFactory.Trivia( DocumentCommentUtilities.CreateSingleLineComment(
								DocumentCommentUtilities.CreateLiteral( GeneratorUtilities.CamelCaseToSpaces( s ) ) ) ) ) ).ToList();

			// Tack the carriage returns onto the individual group names.
			for ( int i = 1; i < enumGroupDecls.Count; i++ )
				enumGroupDecls[i] = enumGroupDecls[i].InsertLeadingTrivia( SyntaxFactory.CarriageReturnLineFeed );

			var groupEnum = SyntaxFactory.EnumDeclaration( enumGroupName)
						.WithModifiers( GeneratorUtilities.PublicTokenList )
						.WithMembers( SyntaxFactory.SeparatedList<EnumMemberDeclarationSyntax>( enumGroupDecls ) )
						.WithLeadingTrivia( SyntaxFactory.Trivia( DocumentCommentUtilities.AddSeeAlso(
							DocumentCommentUtilities.AddSeeAlso(
								// Identifies groups of the control's events.
								DocumentCommentUtilities.CreateSingleLineComment(
									DocumentCommentUtilities.CreateLiteral( "Identifies groups of " ),
									DocumentCommentUtilities.CreateSee( SyntaxFactory.NameMemberCref( Generator.QualifiedRenameVisitor.Visit( symbol ) ) ),
									DocumentCommentUtilities.CreateLiteral( " events." ) ),
								// <seealso cref="Control.EventManager" />
								SyntaxFactory.QualifiedCref(
									Generator.QualifiedRenameVisitor.Visit( symbol ),
									SyntaxFactory.NameMemberCref(
										SyntaxFactory.IdentifierName( EventManagerPropertyName ) ) ) ),
							// <seealso cref="ControlEventManager" />
							SyntaxFactory.NameMemberCref(
								SyntaxFactory.IdentifierName( eventManagerName ) ) ) ) );

			builder.AddType( @namespace, groupEnum, GeneratedTypeKind.MainPublicType );

			// The manager class is public and derives from EventManagerBase. Its members are
			// collected in a ClassDefinition and turned into a syntax node at the end.
			var eventManagerTypeDef = new ClassDefinition( SyntaxFactory.ClassDeclaration( eventManagerName )
						.WithModifiers( GeneratorUtilities.PublicTokenList ) );

			eventManagerTypeDef.AddBaseType(SyntaxFactory.SimpleBaseType(EventManagerBaseType));

			eventManagerTypeDef.WithLeadingTrivia(
						SyntaxFactory.TriviaList(
							SyntaxFactory.Trivia(
							DocumentCommentUtilities.AddSeeAlso(
								// Class that manages events for a control instance
								DocumentCommentUtilities.CreateSingleLineComment(
									DocumentCommentUtilities.CreateLiteral( "Class that manages events for a " ),
									DocumentCommentUtilities.CreateSee( SyntaxFactory.NameMemberCref( Generator.QualifiedRenameVisitor.Visit( symbol ) ) ),
									DocumentCommentUtilities.CreateLiteral( " instance" )),
								// <seealso cref="Control.EventManager" />
								SyntaxFactory.QualifiedCref(
									Generator.QualifiedRenameVisitor.Visit( symbol ),
									SyntaxFactory.NameMemberCref(
										SyntaxFactory.IdentifierName( EventManagerPropertyName ) ) ) ) ) ) );

			// Constructor for the event manager.
			var constructor = SyntaxFactory.ConstructorDeclaration(eventManagerName)
					.WithModifiers(GeneratorUtilities.InternalTokenList)
					.WithInitializer(SyntaxFactory.ConstructorInitializer(SyntaxKind.BaseConstructorInitializer,
								GeneratorUtilities.ToArgumentList(
									// Set the number of events in our base class.
									SyntaxFactory.LiteralExpression(SyntaxKind.NumericLiteralExpression, SyntaxFactory.Literal(enumIdDecls.Count()))
								)))
					.WithBody(SyntaxFactory.Block());

			eventManagerTypeDef.Constructors.Add(new MemberDeclarationItem(eventManagerName, constructor));

			// Create arrays for the event groups that list the indexes of their events.
			foreach (var pair in groupedEvents.OrderBy(p => p.Key))
			{
				string arrayFieldName = pair.Key + "Indexes";

				// Sorts event names alphabetically, not by id value, which fixes the order inside
				// each array.
				pair.Value.Sort();

				var items = pair.Value.Select(n => SyntaxFactory.CastExpression(GeneratorUtilities.Int,
						GeneratorUtilities.CreateSimpleMemberAccess(eventIdEnumName, n)));

				var eventBitCollectionInitializer = SyntaxFactory.ArrayCreationExpression(
					GeneratorUtilities.CreateArray(GeneratorUtilities.Int),
					SyntaxFactory.InitializerExpression(
						SyntaxKind.ArrayInitializerExpression, SyntaxFactory.SeparatedList<ExpressionSyntax>(items)));

				var eventBitCollectionField = GeneratorUtilities.CreateSingleVariableField(
					GeneratorUtilities.CreateArray(GeneratorUtilities.Int),
					arrayFieldName, eventBitCollectionInitializer)
					.WithModifiers(GeneratorUtilities.PrivateStaticReadOnlyTokenList);

				eventManagerTypeDef.Fields.Add(
					new MemberDeclarationItem(arrayFieldName, eventBitCollectionField));
			}

			// Called by RaiseEvent in the finally block after invoking the event.
			eventManagerTypeDef.Methods.Add(
				new MemberDeclarationItem(
				InternalDecrementInProgressEvent,
				CreateEventManagerBumpInProgressMethod(false, eventIdEnumName)));

			// Called by RaiseEvent before invoking the event.
			eventManagerTypeDef.Methods.Add(
				new MemberDeclarationItem(
				InternalIncrementInProgressEvent,
				CreateEventManagerBumpInProgressMethod(true, eventIdEnumName)));

			// The public InProgress(eventId) casts the id to int, so the call binds to the base
			// class overload taking int rather than recursing into itself.
			eventManagerTypeDef.Methods.Add(
				new MemberDeclarationItem("InProgress",
					SyntaxFactory.MethodDeclaration(GeneratorUtilities.Bool, "InProgress")
						.WithModifiers(GeneratorUtilities.PublicTokenList)
						.WithParameterList(GeneratorUtilities.ToParameterList("eventId", SyntaxFactory.IdentifierName(eventIdEnumName)))
						.WithBody(
							// return this.InProgress((int)eventId);
							SyntaxFactory.Block(SyntaxFactory.ReturnStatement(
								SyntaxFactory.InvocationExpression(
									// this.InProgress
									GeneratorUtilities.CreateThisOrBaseMemberAccess("InProgress", false), GeneratorUtilities.ToArgumentList(
										SyntaxFactory.CastExpression(GeneratorUtilities.Int, SyntaxFactory.IdentifierName("eventId")))))))
						.WithLeadingTrivia(SyntaxFactory.Trivia(
							DocumentCommentUtilities.AddReturns(
							DocumentCommentUtilities.AddParam(DocumentCommentUtilities.CreateSingleLineComment(
								DocumentCommentUtilities.CreateLiteral("Returns true if the event is in progress (in progress count > 0)")),
								"eventId", DocumentCommentUtilities.CreateLiteral("The id of the event to evaluate.")), DocumentCommentUtilities.CreateLiteral("True if the event in progress, otherwise false.")))
							)));

			// Build a switch to evaluate groups of events.
			var switchSections = new List<SwitchSectionSyntax>();

			switchSections.Add(GeneratorUtilities.CreateSwitchSection(
						GeneratorUtilities.CreateSimpleMemberAccess(enumGroupName, AllEventsGroupName), new StatementSyntax[] { }).WithStatements(SyntaxFactory.SingletonList<StatementSyntax>(
					// return this.AllEventsEnabled;
					SyntaxFactory.ReturnStatement(
							// this.AllEventsEnabled
							GeneratorUtilities.CreateThisOrBaseMemberAccess("AllEventsEnabled", true))))
				);

			// Skip(1) skips AllEvents, which was inserted at position 0 and is handled by its own
			// section above.
			foreach (var groupName in sortedGroupNames.Skip(1))
			{
				switchSections.Add(GeneratorUtilities.CreateSwitchSection(
							GeneratorUtilities.CreateSimpleMemberAccess(enumGroupName, groupName), new StatementSyntax[] { }).WithStatements(SyntaxFactory.SingletonList<StatementSyntax>(
						// return this.IsEnabled(MouseIndexes);
						SyntaxFactory.ReturnStatement(
								// this.IsEnabled
								SyntaxFactory.InvocationExpression(
										GeneratorUtilities.CreateThisOrBaseMemberAccess("IsEnabled", false),
										// Parameter with the identifiers to check for a specific event.
										GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(groupName + "Indexes"))))))
					);
			}

			var isEnabledEnumMethod = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Bool, "IsEnabled")
					.WithModifiers(GeneratorUtilities.PublicTokenList)
					.WithParameterList(GeneratorUtilities.ToParameterList("group", SyntaxFactory.IdentifierName(enumGroupName)))
					.WithBody(SyntaxFactory.Block(SyntaxFactory.SwitchStatement(SyntaxFactory.IdentifierName("group"))
						.WithSections(SyntaxFactory.List(switchSections)), 
						// return false;
						SyntaxFactory.ReturnStatement(SyntaxFactory.LiteralExpression(SyntaxKind.FalseLiteralExpression))))
						.WithLeadingTrivia(SyntaxFactory.Trivia(
						DocumentCommentUtilities.AddReturns(
						DocumentCommentUtilities.AddParam(
						DocumentCommentUtilities.CreateSingleLineComment(DocumentCommentUtilities.CreateLiteral("Returns true if all events in the group are enabled.")),
						"group", DocumentCommentUtilities.CreateLiteral("Enumeration indicating the event group to evaluate.")), DocumentCommentUtilities.CreateLiteral("true if the event group is enabled; otherwise, false."))));
			
			// Per-event check: casts the id to int so the call binds to the base overload taking
			// int. RaiseEvent relies on this before running any event.
			var isEnabledEventMethod = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Bool, "IsEnabled")
					.WithModifiers(GeneratorUtilities.PublicTokenList)
					.WithParameterList(GeneratorUtilities.ToParameterList("eventId", SyntaxFactory.IdentifierName(eventIdEnumName)))
					.WithBody(SyntaxFactory.Block(
						// return this.IsEnabled((int)eventId);
						SyntaxFactory.ReturnStatement(
								// this.IsEnabled(...)
								SyntaxFactory.InvocationExpression(
									// this.IsEnabled
									GeneratorUtilities.CreateThisOrBaseMemberAccess("IsEnabled", false),
									GeneratorUtilities.ToArgumentList(SyntaxFactory.CastExpression(GeneratorUtilities.Int, SyntaxFactory.IdentifierName("eventId")))))))
						.WithLeadingTrivia(SyntaxFactory.Trivia(
						DocumentCommentUtilities.AddReturns(
						DocumentCommentUtilities.AddParam(
						DocumentCommentUtilities.CreateSingleLineComment(DocumentCommentUtilities.CreateLiteral("Returns true if the event is enabled")),
						"eventId", DocumentCommentUtilities.CreateLiteral("The id of the event to evaluate.")), DocumentCommentUtilities.CreateLiteral("True if the event is enabled; otherwise false."))));

			// Both IsEnabled overloads are stored under one entry, so they are emitted together.
			eventManagerTypeDef.Methods.Add( new MemberDeclarationItem(
				"IsEnabled", SyntaxFactory.List<MemberDeclarationSyntax>(
					new[] { isEnabledEnumMethod, isEnabledEventMethod } ) ) );

			// Build a switch to match against the input identifier for setting all events or those in specified events.
			switchSections.Clear();
			// SetEnabled(AllEvents, enabled) assigns AllEventsEnabled directly, while named groups
			// pass their Indexes array to the base SetEnabled.
			switchSections.Add(GeneratorUtilities.CreateSwitchSection(
							GeneratorUtilities.CreateSimpleMemberAccess(enumGroupName, AllEventsGroupName), new StatementSyntax[] { }).WithStatements(
							SyntaxFactory.List(new StatementSyntax[] { 
								// this.AllEventsEnabled = enabled;
								SyntaxFactory.ExpressionStatement(
										SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression,
											// this.AllEventsEnabled
											GeneratorUtilities.CreateThisOrBaseMemberAccess("AllEventsEnabled", true),
											// enabled
											SyntaxFactory.IdentifierName("enabled"))),
								// break;
								SyntaxFactory.BreakStatement()}))
					);

			foreach (var groupName in sortedGroupNames.Skip(1))
			{
				switchSections.Add(GeneratorUtilities.CreateSwitchSection(
							GeneratorUtilities.CreateSimpleMemberAccess(enumGroupName, groupName), new StatementSyntax[] { }).WithStatements(
							SyntaxFactory.List(new StatementSyntax[] { 
								// this.SetEnabled(PressEventIndexes, enabled);
								GeneratorUtilities.CreateThisOrBaseMethodInvocation("SetEnabled", false, 
										GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName(groupName + "Indexes"), SyntaxFactory.IdentifierName("enabled"))),
                                // break;
                                SyntaxFactory.BreakStatement()}))
					);
			}

			// This switch has no default section, so an undefined group value changes nothing.
			var setEnabledEnumMethod = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, "SetEnabled" )
					.WithModifiers( GeneratorUtilities.PublicTokenList )
					.WithParameterList( GeneratorUtilities.ToParameterList(
						GeneratorUtilities.ToParameter("group", SyntaxFactory.IdentifierName(enumGroupName)), 
						GeneratorUtilities.ToParameter("enabled", GeneratorUtilities.Bool)) )
					.WithBody(SyntaxFactory.Block(SyntaxFactory.SwitchStatement(SyntaxFactory.IdentifierName("group"))
						.WithSections(SyntaxFactory.List(switchSections))))
						.WithLeadingTrivia(SyntaxFactory.Trivia(
						 DocumentCommentUtilities.AddParam(
						 DocumentCommentUtilities.AddParam(
						 DocumentCommentUtilities.CreateSingleLineComment(DocumentCommentUtilities.CreateLiteral("Enables or disables a group of events")),
						 "group", DocumentCommentUtilities.CreateLiteral("Enumeration indicating the group of events to enabled or disabled.")), 
						 "enabled", DocumentCommentUtilities.CreateLiteral("Boolean specifying whether the events are enabled (true) or disabled (false)."))));

			// Per-event SetEnabled casts the id to int and forwards to the base overload.
			var setEnabledEventMethod = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, "SetEnabled")
					.WithModifiers(GeneratorUtilities.PublicTokenList)
					.WithParameterList(GeneratorUtilities.ToParameterList(
						GeneratorUtilities.ToParameter("eventId", SyntaxFactory.IdentifierName(eventIdEnumName)),
						GeneratorUtilities.ToParameter("enabled", GeneratorUtilities.Bool)))
					.WithBody(SyntaxFactory.Block(
					SyntaxFactory.ExpressionStatement(
								// this.SetEnabled((int)eventId, enabled)
								SyntaxFactory.InvocationExpression(
									// this.SetEnabled
									GeneratorUtilities.CreateThisOrBaseMemberAccess("SetEnabled", false),
									GeneratorUtilities.ToArgumentList(SyntaxFactory.CastExpression(GeneratorUtilities.Int, SyntaxFactory.IdentifierName("eventId")), SyntaxFactory.IdentifierName("enabled"))))))
						.WithLeadingTrivia(SyntaxFactory.Trivia(
						 DocumentCommentUtilities.AddParam(
						 DocumentCommentUtilities.AddParam(
						DocumentCommentUtilities.CreateSingleLineComment(DocumentCommentUtilities.CreateLiteral("Enables or disables a specific event.")),
						 "eventId", DocumentCommentUtilities.CreateLiteral("The event whose enabled state is to be changed.")),
						 "enabled", DocumentCommentUtilities.CreateLiteral("Boolean specifying whether the event is enabled (true) or disabled (false)."))));


			eventManagerTypeDef.Methods.Add(new MemberDeclarationItem(
				"SetEnabled", SyntaxFactory.List<MemberDeclarationSyntax>(
					new[] { setEnabledEnumMethod, setEnabledEventMethod } )));

			// The finished manager class is added alongside the two enums as a main public type.
			builder.AddType( @namespace, eventManagerTypeDef.CreateType( true ), GeneratedTypeKind.MainPublicType );
		}

		/// <summary>
		/// Builds the internal IncrementInProgress or DecrementInProgress wrapper. Each takes the
		/// id enum and calls the same-named base method with (int)eventId. The int type carries
		/// Simplifier.SpecialTypeAnnotation so Roslyn's simplifier can reduce it to the keyword
		/// form.
		/// </summary>
		private static MethodDeclarationSyntax CreateEventManagerBumpInProgressMethod(bool increment, string eventIdEnumName)
		{
			return SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, increment ? InternalIncrementInProgressEvent : InternalDecrementInProgressEvent)
				.WithModifiers( GeneratorUtilities.InternalTokenList )
				.WithParameterList(GeneratorUtilities.ToParameterList("eventId", SyntaxFactory.IdentifierName(eventIdEnumName)))
				.WithBody(SyntaxFactory.Block(
					// this.IncrementInProgress( (int)eventId );
					GeneratorUtilities.CreateThisOrBaseMethodInvocation(increment ? InternalIncrementInProgressEvent : InternalDecrementInProgressEvent, false,
						GeneratorUtilities.ToArgumentList(SyntaxFactory.CastExpression(
							GeneratorUtilities.Int.WithAdditionalAnnotations(Simplifier.SpecialTypeAnnotation), SyntaxFactory.IdentifierName("eventId"))))));
		}

		/// <summary>
		/// Returns a new array on each call holding [Browsable(false)] and
		/// [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]. It is used
		/// for hidden members and for the EventManager property.
		/// </summary>
		private static AttributeListSyntax[] CreateDesignTimeHiddenAttributes()
		{
			return new[]
			{
				// [Browsable(false)]
				SyntaxFactory.AttributeList(
					SyntaxFactory.SingletonSeparatedList(
						SyntaxFactory.Attribute(BrowsableAttributeType,
							SyntaxFactory.AttributeArgumentList(SyntaxFactory.SingletonSeparatedList(
								SyntaxFactory.AttributeArgument(SyntaxFactory.LiteralExpression(SyntaxKind.FalseLiteralExpression))))))),

				// [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
				SyntaxFactory.AttributeList(
					SyntaxFactory.SingletonSeparatedList(
						SyntaxFactory.Attribute(DesignerSerializationVisibilityAttributeType,
							SyntaxFactory.AttributeArgumentList(SyntaxFactory.SingletonSeparatedList(
								SyntaxFactory.AttributeArgument(SyntaxFactory.MemberAccessExpression(
									SyntaxKind.SimpleMemberAccessExpression, DesignerSerializationVisibilityType,
									SyntaxFactory.IdentifierName("Hidden"))))))))
			};
		}

		/// <summary>
		/// For an event declared on a type with the event-manager attribute, the normal OnXXX body
		/// is wrapped in a RaiseEvent call, so the manager can suppress it and track it as in
		/// progress. Other events, and symbols that GetActualMemberSymbol maps to a different
		/// member, get the base body unchanged.
		/// </summary>
		protected override BlockSyntax CreateOnEventMethodBody(
						IEventSymbol symbol, string delegateFieldName,
						TypeSyntax eventArgsType, ExpressionSyntax eventArgsParamExpression, string handlerVariableName = "handler")
		{
			var actualMember = ApiGenerator.GetActualMemberSymbol(symbol);

			var parentSymbol = symbol.ContainingType;

			var eventManagerAttrib = GetEventManagerAttrib(parentSymbol);

			// If this is an event on a type that wants to handle event filtering then do so.
			if (symbol == actualMember &&
				eventManagerAttrib != null)
			{
				Tuple<EnumMemberDeclarationSyntax, int> memberItem;

				// Registers the event with weight 1000 only if it is not already present, so an id
				// recorded earlier for the same symbol keeps its declaration and weight.
				if (!_eventIds.TryGetValue(symbol, out memberItem))
				{
					var enumIdDecl = SyntaxFactory.EnumMemberDeclaration(((SimpleNameSyntax)Generator.GetMemberName(symbol)).Identifier.ValueText)
						.WithLeadingTrivia(SyntaxFactory.Trivia(
								// /// Used to identify the event.
								DocumentCommentUtilities.CreateSingleLineComment(
									DocumentCommentUtilities.CreateLiteral("Used to identify the "),
									DocumentCommentUtilities.CreateSee(SyntaxFactory.NameMemberCref(Generator.QualifiedRenameVisitor.Visit(symbol))),
									DocumentCommentUtilities.CreateLiteral(" event.")
									)));

					_eventIds[symbol] = Tuple.Create(enumIdDecl, 1000);
				}

				// Get the new method body we should use.
				var newBody = base.CreateOnEventMethodBody(
						 symbol, delegateFieldName, eventArgsType, SyntaxFactory.IdentifierName("tempArgs"), "handler");

				// The result is this.RaiseEvent(<Ids>.<Name>, <args>, tempArgs => { base body }).
				// The enum member name comes from GetMemberName, the same name the id declaration
				// used.
				return SyntaxFactory.Block(
						 GeneratorUtilities.CreateThisOrBaseMethodInvocation(
									 RaiseEventManagerMethodName, true,
									 GeneratorUtilities.ToArgumentList(
															 SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
																	SyntaxFactory.IdentifierName(GetEventIdEnumName(symbol.ContainingType)),
																	(SimpleNameSyntax)Generator.GetMemberName(symbol)),
															 eventArgsParamExpression,
															 SyntaxFactory.ParenthesizedLambdaExpression(GeneratorUtilities.ToParameterList("tempArgs"), newBody)
												)));
			} 
			else
				return base.CreateOnEventMethodBody(
					 symbol, delegateFieldName, eventArgsType, eventArgsParamExpression, handlerVariableName);
		}

		/// <summary>
		/// The property change id builder is told about a property only when the base actually
		/// produced an item for it; a null item is passed through untouched.
		/// </summary>
		protected internal override MemberDeclarationItem CreatePropertyItem(
			IPropertySymbol symbol, string newPropertyName, SplitPropertyItem splitPropertyItem,
			DocumentationCommentTriviaSyntax splitPropertyDocComment)
		{
			var item = base.CreatePropertyItem(
				symbol, newPropertyName, splitPropertyItem, splitPropertyDocComment);

			if (item != null)
				_propChangeBuilder.OnCreatePropertyItem(
					 symbol, newPropertyName, splitPropertyItem);

			return item;
		}

		/// <summary>
		/// Builds the control's private void RaiseEvent&lt;TArgs&gt;(XEventIds eventId, TArgs args,
		/// System.Action&lt;TArgs&gt; raiseEvent). When EventManager.IsEnabled(eventId) is false,
		/// raiseEvent is never invoked, so the OnXXX logic and its handlers do not run. Otherwise,
		/// the in-progress count is raised, raiseEvent(args) runs, and the finally block lowers the
		/// count again even when a handler throws.
		/// </summary>
		private MethodDeclarationSyntax CreateRaiseEventMethod(INamedTypeSymbol typeSymbol, string eventIdName)
		{
			var tryBlock = SyntaxFactory.Block(
				SyntaxFactory.TryStatement().WithBlock(SyntaxFactory.Block(
					// this.EventManager.IncrementInProgress(eventId);
					SyntaxFactory.ExpressionStatement(SyntaxFactory.InvocationExpression(SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
						GeneratorUtilities.CreateThisOrBaseMemberAccess(EventManagerPropertyName, true),
						SyntaxFactory.IdentifierName(InternalIncrementInProgressEvent)),
						GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName("eventId")))),
					// Now that we're ready, raise the event. The caller will pass in OnEvent in a lambda.
					// raiseEvent(args);
					SyntaxFactory.ExpressionStatement(SyntaxFactory.InvocationExpression(SyntaxFactory.IdentifierName("raiseEvent"), GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName("args"))))))
					.WithFinally(
						SyntaxFactory.FinallyClause(SyntaxFactory.Block(
							// this.EventManager.DecrementInProgress(eventId);
							SyntaxFactory.ExpressionStatement(SyntaxFactory.InvocationExpression(SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
								GeneratorUtilities.CreateThisOrBaseMemberAccess(EventManagerPropertyName, true),
								SyntaxFactory.IdentifierName(InternalDecrementInProgressEvent)),
								GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName("eventId"))))))));

			var raiseEventBlock = SyntaxFactory.Block(
				// if ( this.EventManager.IsEnabled( eventId ) )
				SyntaxFactory.IfStatement(
					SyntaxFactory.InvocationExpression(SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression,
						GeneratorUtilities.CreateThisOrBaseMemberAccess(EventManagerPropertyName, true),
						SyntaxFactory.IdentifierName("IsEnabled")),
						GeneratorUtilities.ToArgumentList(SyntaxFactory.IdentifierName("eventId"))),
					tryBlock));

			var raiseEventMethodDef = SyntaxFactory.MethodDeclaration(GeneratorUtilities.Void, RaiseEventManagerMethodName)
											  .WithModifiers(GeneratorUtilities.PrivateTokenList).WithTypeParameterList(GeneratorUtilities.ToTypeParameterList("TArgs"));
			// The eventId parameter uses the type's id enum name. GetEventIdEnumName gives null
			// without the attribute, but AddEventManagerMembers only calls this method after
			// finding it.
			raiseEventMethodDef =
				raiseEventMethodDef.WithParameterList(
										 GeneratorUtilities.ToParameterList(GeneratorUtilities.ToParameter("eventId", SyntaxFactory.IdentifierName(GetEventIdEnumName(typeSymbol))),
											GeneratorUtilities.ToParameter("args", SyntaxFactory.IdentifierName("TArgs")),
											GeneratorUtilities.ToParameter("raiseEvent", SyntaxFactory.QualifiedName(
												 SyntaxFactory.IdentifierName("System"), SyntaxFactory.GenericName("Action").WithTypeArgumentList(
													  SyntaxFactory.TypeArgumentList(SyntaxFactory.SingletonSeparatedList<TypeSyntax>(SyntaxFactory.IdentifierName("TArgs")))))))).WithBody(raiseEventBlock);

			return raiseEventMethodDef;
		}

		/// <summary>
		/// Generates all types for one symbol. _eventIds is cleared before and after, so ids
		/// gathered for one control never leak into the next. The event manager types are emitted
		/// only after the base has built the control, so every id registered during that build is
		/// included.
		/// </summary>
		public override void CreateTypes( CompilationBuilder builder, INamedTypeSymbol symbol, string @namespace )
		{
			_eventIds.Clear();

			base.CreateTypes( builder, symbol, @namespace );

			// Event managers

			var eventManagerAttrib = AttributeUtilities.GetAttribute(
				symbol.GetAttributes(), EventManagerAttribName );

			if ( eventManagerAttrib != null )
				CreateEventManager( builder, symbol, @namespace, eventManagerAttrib );

			_eventIds.Clear();
		}

		/// <summary>
		/// Narrows the base generator to the WinForms one passed to the constructor, exposing its
		/// license, rename, brush and style members.
		/// </summary>
		internal WinFormApiGenerator Generator
		{
			get { return (WinFormApiGenerator)base.Generator; }
		}

		/// <summary>
		/// Derives the private backing field name: "_" plus the lower-cased first character plus
		/// the rest. Brush becomes _brush, and X becomes _x. An indexer is logged as an error, but
		/// a name is still returned.
		/// </summary>
		private string GetBackingFieldName( IPropertySymbol property )
		{
			Generator.LogErrorIf( property.IsIndexer, property,
				"We should not be trying to generate a backing field for an indexer property." );

			var name = "_" + char.ToLower( property.Name[0] );

			if ( property.Name.Length > 1 )
				name += property.Name.Substring( 1 );

			return name;
		}

		/// <summary>
		/// The id enum name is the attribute's first constructor argument plus "EventIds". It is
		/// null when the type lacks the event-manager attribute.
		/// </summary>
		private static string GetEventIdEnumName(INamedTypeSymbol symbol)
		{
			var eventManagerAttrib = GetEventManagerAttrib( symbol );

			if ( null == eventManagerAttrib ) return null;

			return GeneratorUtilities.GetString(eventManagerAttrib.ConstructorArguments[0]) + "EventIds";
		}

		private static AttributeData GetEventManagerAttrib( INamedTypeSymbol symbol )
		{
			return AttributeUtilities.GetAttribute(
				symbol.GetAttributes(), EventManagerAttribName );
		}

		/// <summary>
		/// Appends "EventManager" to the name from the generator's type info for the symbol. The
		/// same text is used as the generated property name, so the class is that name with the
		/// type name in front.
		/// </summary>
		private string GetEventManagerClassName(INamedTypeSymbol symbol)
		{
			return Generator.TypeInfoFromSymbol( symbol, true ).Name + EventManagerPropertyName;
		}

		/// <summary>
		/// Builds the style sink method name, with the split item name appended when present:
		/// Appearance with split Header gives AppearanceHeader_PropertyChanged.
		/// InitializePropertyAccessors and DisposeStyles must produce the same name, and both call
		/// this method.
		/// </summary>
		private string GetStyleEventSinkName( IPropertySymbol symbol, SplitPropertyItem splitPropertyItem )
		{
			var name = symbol.Name;

			if ( splitPropertyItem != null )
				name += splitPropertyItem.Name;

			return name + "_PropertyChanged";
		}

		/// <summary>
		/// Replaces accessors for settable, non-indexer properties without a delegate wrapper whose
		/// type matches the generator's portable brush or portable style symbol. Each such property
		/// gets a private backing field inserted at the front of additionalMembers. All other cases
		/// go to the base implementation.
		/// </summary>
		protected override void InitializePropertyAccessors(
			ISymbol fieldOrPropertySymbol, IGTypeSymbol internalPropertyType,
			SplitPropertyItem splitPropertyItem, DelegateWrapperInfo delegateWrapperInfo,
			bool needsSetter, ExpressionSyntax fromTypeExpression, ExpressionSyntax toTypeExpression,
			ref AccessorDeclarationSyntax getter, ref AccessorDeclarationSyntax setter,
			ref SyntaxList<MemberDeclarationSyntax> additionalMembers )
		{
			if ( delegateWrapperInfo == null &&
				fieldOrPropertySymbol.Kind == SymbolKind.Property &&
				needsSetter && !((IPropertySymbol)fieldOrPropertySymbol).IsIndexer )
			{
				var propSymbol = fieldOrPropertySymbol as IPropertySymbol;

				// Brush branch. It applies only when the generator has a data visualization brush
				// symbol and the property type equals the portable brush symbol.
				if ( Generator.DataVisualizationBrushSymbol != null &&
					propSymbol.Type.Equals( Generator.PortableBrushSymbol ) )
				{
					var backingFieldName = GetBackingFieldName( propSymbol );
					var backingFieldMA = GeneratorUtilities.CreateThisOrBaseMemberAccess( backingFieldName, true );

					additionalMembers = additionalMembers.Insert( 0,
						GeneratorUtilities.CreateSingleVariableField( Generator.QualifiedRenameVisitor.Visit(
							 propSymbol.Type ), backingFieldName, null ).WithModifiers( GeneratorUtilities.PrivateTokenList ) );

					// The getter returns the field; the value is never read back from the
					// underlying object.
					getter = getter.WithBody( SyntaxFactory.Block( SyntaxFactory.SingletonList<StatementSyntax>(
						SyntaxFactory.ReturnStatement( backingFieldMA ) ) ) );

					// Without a toTypeExpression, the setter is left as the caller supplied it.
					// Otherwise, the generated setter assigns the field and runs toTypeExpression
					// only when the value differs, so setting the same brush twice pushes nothing.
					if ( null != toTypeExpression )
					{
						var valueID = SyntaxFactory.IdentifierName( "value" );

						setter = setter.WithBody( SyntaxFactory.Block(
							// if ( this._brush != value )
							SyntaxFactory.IfStatement(
									GeneratorUtilities.Equals( false, backingFieldMA, valueID, internalPropertyType.SpecialType ),
									SyntaxFactory.Block(
										// this._brush = value;
										SyntaxFactory.ExpressionStatement( GeneratorUtilities.Assign(
											backingFieldMA, valueID ) ),
										SyntaxFactory.ExpressionStatement( toTypeExpression ) ) ) ) );
					}

					return;
				}
				else if ( Generator.DataVisualizationStyleSymbol != null &&
					propSymbol.Type.Equals( Generator.PortableStyleSymbol ) )
				{
					var backingFieldName = GetBackingFieldName( propSymbol );

					var backingFieldMA = GeneratorUtilities.CreateThisOrBaseMemberAccess( backingFieldName, true );

					additionalMembers = additionalMembers.Insert( 0,
						GeneratorUtilities.CreateSingleVariableField( Generator.QualifiedRenameVisitor.Visit(
							 propSymbol.Type ), backingFieldName, null ).WithModifiers( GeneratorUtilities.PrivateTokenList ) );

					string sinkMethodName = GetStyleEventSinkName( propSymbol, splitPropertyItem );
					var eventMA = GeneratorUtilities.CreateSimpleMemberAccess( backingFieldMA, "PropertyChanged" );

					var sinkMethodMA = GeneratorUtilities.CreateThisOrBaseMemberAccess( sinkMethodName, true );

					getter = getter.WithBody( SyntaxFactory.Block(
						// if ( this._style == null )
						SyntaxFactory.IfStatement( GeneratorUtilities.EqualsNull( true, backingFieldMA ),
							SyntaxFactory.Block(
								// this._style = <source> ?? new Style();
								SyntaxFactory.ExpressionStatement( GeneratorUtilities.Assign(
									backingFieldMA, SyntaxFactory.BinaryExpression( SyntaxKind.CoalesceExpression,
										fromTypeExpression, SyntaxFactory.ObjectCreationExpression(
											Generator.QualifiedRenameVisitor.Visit( propSymbol.Type ) )
												.WithArgumentList( SyntaxFactory.ArgumentList() ) ) ) ),
												TypeBuilderBase.DefaultCreateInternalEventCallback( true, eventMA, sinkMethodMA ) ) ),
						SyntaxFactory.ReturnStatement( backingFieldMA ) ) );

					if ( null != toTypeExpression )
					{
						var valueID = SyntaxFactory.IdentifierName( "value" );

						// Setter order matters. When the value differs, the sink callback is
						// applied to the old non-null style with false, then the field is
						// assigned, the value is pushed through toTypeExpression, and the callback
						// is applied to the new non-null style with true.
						setter = setter.WithBody( SyntaxFactory.Block(
							// if ( this._style != value )
							SyntaxFactory.IfStatement(
									GeneratorUtilities.Equals( false, backingFieldMA, valueID, SpecialType.None ),
										SyntaxFactory.Block(
										SyntaxFactory.IfStatement( GeneratorUtilities.EqualsNull( false, backingFieldMA ),
											TypeBuilderBase.DefaultCreateInternalEventCallback( false, eventMA, sinkMethodMA ) ),
										// this._style = value;
										SyntaxFactory.ExpressionStatement( GeneratorUtilities.Assign( backingFieldMA, valueID ) ),
										SyntaxFactory.ExpressionStatement(toTypeExpression),
										SyntaxFactory.IfStatement(GeneratorUtilities.EqualsNull( false, backingFieldMA),										
										TypeBuilderBase.DefaultCreateInternalEventCallback(true, eventMA, sinkMethodMA ) ) ) ) ) );
					}

					// The sink declares a local named value holding the field, so the same
					// toTypeExpression the setter uses, which refers to value, can push the style
					// again whenever the style object changes.
					var sinkMethod = SyntaxFactory.MethodDeclaration( GeneratorUtilities.Void, sinkMethodName ).WithModifiers( GeneratorUtilities.PrivateTokenList ).WithParameterList(
							 GeneratorUtilities.ToParameterList(
								 GeneratorUtilities.ToParameter( "sender", GeneratorUtilities.Object ),
								 GeneratorUtilities.ToParameter( "e", GeneratorUtilities.PropertyChangedEventArgs ) ) ).WithBody( SyntaxFactory.Block(
							 // var value = this._style;
							 GeneratorUtilities.CreateSingleVariableLocal( GeneratorUtilities.Var, "value", backingFieldMA ),
							 SyntaxFactory.ExpressionStatement( toTypeExpression )
							 ) );

					additionalMembers = additionalMembers.Add( sinkMethod );

					// Recorded so InitializeTypeDefinition can add a DisposeStyles statement for
					// this field and sink.
					_stylePropertiesForDispose.Add( Tuple.Create( propSymbol, splitPropertyItem ) );

					return;
				}
			}

			base.InitializePropertyAccessors(
				fieldOrPropertySymbol, internalPropertyType, splitPropertyItem, delegateWrapperInfo,
				needsSetter, fromTypeExpression, toTypeExpression, ref getter, ref setter, ref additionalMembers );
		}

		/// <summary>
		/// Fills the type definition. Licensed types first get their license members, then the base
		/// runs, then event manager members and the property change builder's exit step are
		/// applied. Finally, a DisposeStyles method is built from any recorded style properties.
		/// </summary>
		protected override void InitializeTypeDefinition( INamedTypeSymbol symbol, TypeDefinition definition )
		{
			var typeInfo = Generator.GetTypeInfo( symbol );

			if ( typeInfo.IsLicensed )
			{
				// The private license field starts as null; the constructor check fills it and the
				// explicit License property returns it.
				definition.Fields.Add( new MemberDeclarationItem( LicenseField,
					// private License license = null;
					GeneratorUtilities.CreateSingleVariableField( Generator.UltraLicenseType, LicenseField, GeneratorUtilities.Null ).WithModifiers(
						GeneratorUtilities.PrivateTokenList ) ) );

				// [LicenseProvider( typeof( LicenseProvider ) )]
				definition.AddAttributeLists( GeneratorUtilities.ToAttributeList( LicenseProviderAttributeType,
						SyntaxFactory.TypeOfExpression( Generator.UltraLicenseProviderType ) ) );

				// [UltraLicense( "Control" )]
				definition.AddAttributeLists( GeneratorUtilities.ToAttributeList( Generator.UltraLicenseAttributeType,
					GeneratorUtilities.CreateLiteralExpression( typeInfo.Name ) ) );

				definition.AddBaseType( SyntaxFactory.SimpleBaseType(
					 Generator.IUltraLicensedComponentType ) );

				// Two members are kept together under one "About/Licensing" interface entry. One
				// is a public About property, visible only at design time, that returns null and
				// opens the about dialog editor. The other is the explicit
				// IUltraLicensedComponent.License property returning the license field.
				var licenseProperty = SyntaxFactory.List<MemberDeclarationSyntax>().Add( SyntaxFactory.PropertyDeclaration( GeneratorUtilities.Object, "About" )
							.WithModifiers( GeneratorUtilities.PublicTokenList )
							.WithAccessorList(
								GeneratorUtilities.CreatePropertyAccessors(
									SyntaxFactory.Block( SyntaxFactory.ReturnStatement( GeneratorUtilities.Null ) ) ) )
							.AddAttributeLists(
								// [DesignOnly(true)]
								GeneratorUtilities.ToAttributeList( DesignTimeOnlyAttributeType, GeneratorUtilities.CreateLiteralExpression( true ) ),

								// [LocalizedDescription("LD_Control_P_About")]
								CreateDescriptionAttribute( symbol, "About", "Display the about dialog." ),

								// [LocalizedCategory("LC_Design")]
								CreateCategoryAttribute( "Design" ),

								// [EditorBrowsable(EditorBrowsableState.Never)]
								GeneratorUtilities.ToAttributeList( EditorBrowsableAttributeType,
										GeneratorUtilities.CreateSimpleMemberAccess( EditorBrowsableStateType, "Never" ) ),

								// [DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
								GeneratorUtilities.ToAttributeList( DesignerSerializationVisibilityAttributeType,
									GeneratorUtilities.CreateSimpleMemberAccess( DesignerSerializationVisibilityType, "Hidden" ) ),

								// [ParenthesizePropertyName(true)]
								GeneratorUtilities.ToAttributeList( ParenthesizePropertyNameAttributeType,
									GeneratorUtilities.CreateLiteralExpression( true ) ),

								// [Editor( typeof( AboutDialogEditor ), typeof( UITypeEditor ) )]
								GeneratorUtilities.ToAttributeList( EditorAttributeType,
									SyntaxFactory.TypeOfExpression( Generator.AboutDialogEditorType ),
									SyntaxFactory.TypeOfExpression( UITypeEditorType ) ) )
							.WithLeadingTrivia( SyntaxFactory.CarriageReturnLineFeed,
								SyntaxFactory.Trivia( DocumentCommentUtilities.CreateSingleLineComment(
								DocumentCommentUtilities.CreateLiteral( "Display the about dialog." ) ) ) ) ).Add( SyntaxFactory.PropertyDeclaration( Generator.UltraLicenseType, "License" )
							// License IUltraLicensedComponent.License
							.WithExplicitInterfaceSpecifier(
								SyntaxFactory.ExplicitInterfaceSpecifier( Generator.IUltraLicensedComponentType ) )
							.WithAccessorList(
								GeneratorUtilities.CreatePropertyAccessors(
									SyntaxFactory.Block( SyntaxFactory.ReturnStatement(
									GeneratorUtilities.CreateThisOrBaseMemberAccess( LicenseField, true ) ) ) ) ) );

				definition.Interfaces.Add(
					new MemberDeclarationItem( "About/Licensing", licenseProperty ) );
			}

			base.InitializeTypeDefinition( symbol, definition );

			// The event manager members are added only after the base definition exists, and only
			// when the attribute is on this type itself.
			var eventManagerAttrib = GetEventManagerAttrib( symbol );

			if ( eventManagerAttrib != null )
				AddEventManagerMembers( symbol, definition, eventManagerAttrib );

			_propChangeBuilder.OnExitTypeDefinition( symbol, definition );

			// Sorting by property name keeps the DisposeStyles statements in a stable order. The
			// list is copied and then cleared, so the next type starts with no recorded styles.
			if ( _stylePropertiesForDispose.Count > 0 )
			{
				_stylePropertiesForDispose.Sort( ( x, y ) => x.Item1.Name.CompareTo( y.Item1.Name ) );

				var items = _stylePropertiesForDispose.ToArray();

				_stylePropertiesForDispose.Clear();

				var statements = new List<StatementSyntax>();

				foreach ( var t in items )
				{
					var propSymbol = t.Item1;
					var splitPropertyItem = t.Item2;

					var backingFieldName = GetBackingFieldName( propSymbol );

					var backingFieldMA = GeneratorUtilities.CreateThisOrBaseMemberAccess( backingFieldName, true );
					var eventMA = GeneratorUtilities.CreateSimpleMemberAccess( backingFieldMA, "PropertyChanged" );

					string sinkMethodName = GetStyleEventSinkName( propSymbol, splitPropertyItem );
					var sinkMethodMA = GeneratorUtilities.CreateThisOrBaseMemberAccess( sinkMethodName, true );

					// Each statement is if (field != null) followed by the sink callback with
					// false. This is the same form the setter applies to a style before replacing
					// it.
					statements.Add(
						SyntaxFactory.IfStatement( GeneratorUtilities.EqualsNull( false, backingFieldMA ),
						TypeBuilderBase.DefaultCreateInternalEventCallback( false, eventMA, sinkMethodMA ) ) );
				}

				var disposeStylesMethod = SyntaxFactory.MethodDeclaration( GeneratorUtilities.Void, "DisposeStyles" ).WithModifiers( 
					GeneratorUtilities.PrivateTokenList ).WithBody( SyntaxFactory.Block( statements ) );

				definition.Methods.Add( new MemberDeclarationItem( "DisposeStyles", disposeStylesMethod ) );
			}
		}

		/// <summary>
		/// Helper methods are needed when the base wants them or when the property change builder
		/// will assign ids to this property.
		/// </summary>
		protected internal override bool NeedsSyncFlattenHelperMethods( IPropertySymbol property )
		{
			return base.NeedsSyncFlattenHelperMethods( property ) || _propChangeBuilder.WillCreatePropertyIds( property );
		}

		internal override void OnAfterCreateTypes(CompilationBuilder builder)
		{
			base.OnAfterCreateTypes( builder );

			// Property change enums are added once, after every type in the run has been
			// generated.
			_propChangeBuilder.AddPropertyChangeEnums( builder );
		}

		internal override void OnBeforeCreateTypes(CompilationBuilder builder)
		{
			base.OnBeforeCreateTypes( builder );

			// A fresh builder per run, so property ids collected in an earlier run are not carried
			// over.
			_propChangeBuilder = new WinFormPropertyChangeIdBuilder( this );
		}

		/// <summary>
		/// True only when the include-description attribute exists and its first constructor
		/// argument is true; a missing attribute means no description.
		/// </summary>
		private static bool ShouldIncludeDescription( AttributeData includeDescriptionAttrib )
		{
			if ( includeDescriptionAttrib != null )
			{
				if ( (bool)GeneratorUtilities.GetBool( includeDescriptionAttrib.ConstructorArguments[0] ) )
				{
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Reset methods follow exactly the same rule as ShouldSerialize methods.
		/// </summary>
		protected override bool ShouldIncludeResetMethods( INamedTypeSymbol symbol )
		{
			return ShouldIncludeShouldSerializeMethods( symbol );
		}

		/// <summary>
		/// No ShouldSerialize methods for a null symbol, value types or event args classes; every
		/// other type gets them.
		/// </summary>
		protected override bool ShouldIncludeShouldSerializeMethods( INamedTypeSymbol symbol )
		{
			if ( null == symbol )
				return false;

			if ( symbol.IsValueType )
			{
				return false;
			}

			if ( GeneratorUtilities.IsEventArgsClass( symbol ) )
				return false;

			return true;
		}

		/// <summary>
		/// Sealing is decided by the base builder alone.
		/// </summary>
		protected internal override bool ShouldSealGeneratedType( INamedTypeSymbol symbol )
		{
			return base.ShouldSealGeneratedType( symbol );
		}
	}
}
