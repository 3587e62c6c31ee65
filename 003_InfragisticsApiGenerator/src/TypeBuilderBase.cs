/*
 * Base class for builders that turn symbols of a Roslyn compilation into generated C# syntax.
 * Subclasses implement CreateTypes, and the base supplies shared helpers: property declarations
 * with modifiers, doc comments and attributes, event add/remove accessors that forward to an
 * internal event, INotifyPropertyChanged members, and explicit widget interface properties.
 * Builders share the Generator, DefaultNamespace, EnumRewriter and Resources fields, and also the
 * DelegatesNeedingWrappers set. OnBeforeCreateTypes clears that set and OnAfterCreateTypes emits
 * one wrapper class per delegate in it, so only delegates added between those two calls get
 * wrappers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
	internal abstract class TypeBuilderBase
	{
		#region Public Members

		#region CreateTypes

		/// <summary>
		/// Each subclass emits the generated types for symbol into builder under the given
		/// namespace; the @ prefix is needed because namespace is a C# keyword.
		/// </summary>
		public abstract void CreateTypes( CompilationBuilder builder, INamedTypeSymbol symbol, string @namespace );

		#endregion //CreateTypes

		#endregion //Public Members

		#region Protected Members

		#region Fields

		/// <summary>
		/// Supplies the compilation, attribute info, settings and shared helpers that every method
		/// below relies on.
		/// </summary>
		protected internal readonly ApiGenerator Generator;

		/// <summary>
		/// Created empty for each builder instance in the constructor.
		/// </summary>
		internal readonly Dictionary<string, Object> Resources;

		/// <summary>
		/// Target namespace resolved for the compilation's assembly in the constructor;
		/// OnAfterCreateTypes places every delegate wrapper class in it.
		/// </summary>
		internal readonly string DefaultNamespace;

		protected readonly EnumRewriter EnumRewriter;

		internal const string ExternalObjectFieldName = "_externalObject";

		/// <summary>
		/// Used as the non-Xamarin.Forms name of the explicit property built by
		/// CreateIWidgetInternalObjectImpl.
		/// </summary>
		internal const string ExternalObjectPropertyName = "ExternalObject";

		#endregion //Fields

		#region Private/Internal

		/// <summary>
		/// Being a set, a delegate added more than once still yields only one wrapper in
		/// OnAfterCreateTypes.
		/// </summary>
		protected readonly HashSet<INamedTypeSymbol> DelegatesNeedingWrappers = new HashSet<INamedTypeSymbol>();

		#endregion //Private/Internal

		#region Constructor


		protected TypeBuilderBase( ApiGenerator generator )
		{
			this.Generator = generator;
			// Reads Compilation and AttributeInfo from the generator, so both must already be set
			// up when a builder is constructed.
			this.DefaultNamespace = generator.AttributeInfo.GetTargetNamespace( generator.Compilation.Assembly, String.Empty );
			this.EnumRewriter = new EnumRewriter( generator );
			this.Resources = new Dictionary<string, object>();
		}

		#endregion //Constructor

		#region Methods

		#region AddAdditionalAttributes

		/// <summary>
		/// Enable sub classes to add custom attributes to widget element properties
		/// </summary>
		protected virtual T AddAdditionalAttributes<T> ( ISymbol originalMemberSymbol, string newMemberName, T node, SplitPropertyItem splitPropertyItem = null ) where T : SyntaxNode
		{
			// The base returns node unchanged. CreatePropertySyntax calls this after all other
			// attribute lists are added and before the leading trivia is restored.
			return node;
		}

		#endregion //AddAdditionalAttributes

		#region AddMemberDescription
		/// <summary>
		/// Adds a System.ComponentModel.Description attribute holding the text of the member's doc
		/// comment, and returns the node unchanged when there is nothing to add.
		/// </summary>
		protected T AddMemberDescription<T> ( ISymbol originalSymbol, string newMemberName, T newMemberNode ) where T : SyntaxNode
		{
			string description;

			// The conditions short-circuit in order: the node must carry structured trivia such as
			// a doc comment, the generator setting must be on, and the extracted text must still
			// be non-empty after Trim, so a whitespace-only comment adds no attribute.
			if ( newMemberNode.HasStructuredTrivia &&
				Generator.ShouldGenerateDescriptionAttributes &&
				!String.IsNullOrEmpty( description = DocumentCommentToStringWriter.GetDocumentComment( newMemberNode, Generator ) ) &&
				!String.IsNullOrEmpty( description = description.Trim() ) )
			{
				AttributeListSyntax attrs = this.CreateDescriptionAttribute( originalSymbol, newMemberName, description );
				// An override of CreateDescriptionAttribute can return null to suppress the
				// attribute for a member.
				if ( attrs != null )
				{
					// Leading trivia belongs to the node's first token, so adding attributes with
					// it attached would leave the doc comment between the attribute and the
					// modifiers; it is removed first and reattached above the attribute list.
					SyntaxTriviaList leadingTrivia = newMemberNode.GetLeadingTrivia();
					newMemberNode = newMemberNode.WithoutLeadingTrivia();
					newMemberNode = ( T )GeneratorUtilities.AddAttributeLists( newMemberNode, attrs );
					newMemberNode = GeneratorUtilities.InsertLeadingTrivia( newMemberNode, leadingTrivia );
				}
			}

			return newMemberNode;
		}
		#endregion //AddMemberDescription

		#region AddINotifyPropertyChanged

		/// <summary>
		/// Makes definition implement INotifyPropertyChanged by adding the base interface, a public
		/// PropertyChanged event field and an OnPropertyChanged(string) method, each with a
		/// generated comment.
		/// </summary>
		internal static void AddINotifyPropertyChanged( TypeDefinition definition, bool isSealed )
		{
			// Only the base type is added here; the event and method that satisfy the interface
			// are added next.
			definition.AddBaseType( SyntaxFactory.SimpleBaseType( GeneratorUtilities.INotifyPropertyChangedInterface ) );

			// Events
			definition.Events.Add( new MemberDeclarationItem( "PropertyChanged", SyntaxFactory.EventFieldDeclaration(
										SyntaxFactory.VariableDeclaration( GeneratorUtilities.PropertyChangedEventHandler )
										 .WithVariables( SyntaxFactory.SingletonSeparatedList(
											 SyntaxFactory.VariableDeclarator( SyntaxFactory.Identifier( "PropertyChanged" ) ) ) ) )
									  .WithModifiers( GeneratorUtilities.PublicTokenList )
									  .WithLeadingTrivia( SyntaxFactory.CarriageReturnLineFeed,
										 SyntaxFactory.Trivia( DocumentCommentUtilities.CreateSingleLineComment(
											 DocumentCommentUtilities.CreateLiteral( "Invoked when a property of the object has been changed." ) ) ) ) ) );

			// Methods
			definition.Methods.Add( new MemberDeclarationItem( "OnPropertyChanged",
				SyntaxFactory.MethodDeclaration( GeneratorUtilities.Void, "OnPropertyChanged" )
				  .WithModifiers( isSealed
					? GeneratorUtilities.ProtectedTokenList
					: GeneratorUtilities.ProtectedVirtualTokenList )
				  .WithParameterList( GeneratorUtilities.ToParameterList( "propertyName", GeneratorUtilities.String ) )
				  .WithLeadingTrivia( SyntaxFactory.CarriageReturnLineFeed,
					SyntaxFactory.Trivia(
						DocumentCommentUtilities.AddParam(
							DocumentCommentUtilities.CreateSingleLineComment(
								DocumentCommentUtilities.CreateLiteral( String.Format( "Used to raise the {0} event when a property of the object has been changed.",
									"PropertyChanged" ) ) ),
							"propertyName",
							DocumentCommentUtilities.CreateLiteral( "The name of the property that was changed" ) ) ) )
				  .WithBody(
				   SyntaxFactory.Block(
						// var handler = this.PropertyChanged;
						GeneratorUtilities.CreateSingleVariableLocal( GeneratorUtilities.Var, "handler",
							 GeneratorUtilities.CreateThisOrBaseMemberAccess( "PropertyChanged", true ) ),
						// if ( null != handler )
						//	handler(this, new PropertyChangedEventArgs(prop));
						SyntaxFactory.IfStatement(
							GeneratorUtilities.EqualsNull( false, SyntaxFactory.IdentifierName( "handler" ) ),
							SyntaxFactory.ExpressionStatement( SyntaxFactory.InvocationExpression(
								SyntaxFactory.IdentifierName( "handler" ) ).WithArgumentList(
												  GeneratorUtilities.ToArgumentList(
													 SyntaxFactory.ThisExpression(),
													 SyntaxFactory.ObjectCreationExpression(
														 GeneratorUtilities.PropertyChangedEventArgs ).WithArgumentList(
														  GeneratorUtilities.ToArgumentList( SyntaxFactory.IdentifierName( "propertyName" ) ) )
												  ) ) ) ) ) ) ) );
		}
		#endregion //AddINotifyPropertyChanged

		#region CreateDescriptionAttribute
		/// <summary>
		/// Fully qualified so generated files compile without a using directive for
		/// System.ComponentModel.
		/// </summary>
		private static readonly NameSyntax DescriptionAttributeType = SyntaxFactory.QualifiedName(
			SyntaxFactory.QualifiedName( SyntaxFactory.IdentifierName( "System" ), SyntaxFactory.IdentifierName( "ComponentModel" ) ), SyntaxFactory.IdentifierName( "Description" ) );

		protected virtual AttributeListSyntax CreateDescriptionAttribute( ISymbol originalMemberSymbol, string newMemberName, string description )
		{
			// SyntaxFactory.Literal escapes quotes and control characters, so any doc comment text
			// yields a valid string literal.
			return SyntaxFactory.AttributeList(
				SyntaxFactory.SingletonSeparatedList(
					SyntaxFactory.Attribute(
						DescriptionAttributeType,
						SyntaxFactory.AttributeArgumentList(
							SyntaxFactory.SingletonSeparatedList(
								SyntaxFactory.AttributeArgument(
									SyntaxFactory.LiteralExpression(
										SyntaxKind.StringLiteralExpression,
										SyntaxFactory.Literal( description ) ) ) ) ) ) ) );
		}
		#endregion //CreateDescriptionAttribute

		#region CreateEventAccessors

		/// <summary>
		/// Used whenever callers of CreateEventAccessors pass no callback; it emits a plain += or
		/// -= statement.
		/// </summary>
		protected static readonly CreateInternalEventCallback DefaultCreateInternalEventCallback = CreateInternalEvent;

		/// <summary>
		/// Returns the statement that attaches (isAdd true) or detaches the wrapper's handler
		/// expression to or from the internal event expression; the statement becomes the body of
		/// the transition if in CreateEventAccessor.
		/// </summary>
		internal delegate StatementSyntax CreateInternalEventCallback( bool isAdd, ExpressionSyntax internalEventExpression, ExpressionSyntax privateEventSinkExpression );

		internal static AccessorListSyntax CreateEventAccessors( string internalEventName,
			 string onEventMethod, string fieldName, TypeSyntax publicDelegateType, string implementationMember, TypeSyntax explicitInterfaceCast = null, bool checkImplementationForNull = false, string onEventChangedMethodName = null, CreateInternalEventCallback internalEventCallback = null )
		{
			// Both accessors receive the same arguments and differ only in isAdd, so add and
			// remove stay symmetric.
			return SyntaxFactory.AccessorList(
				  SyntaxFactory.List( new[]
					{
						TypeBuilderBase.CreateEventAccessor(internalEventName, onEventMethod,
							fieldName, publicDelegateType, true, implementationMember, explicitInterfaceCast, checkImplementationForNull, onEventChangedMethodName, internalEventCallback ?? TypeBuilderBase.DefaultCreateInternalEventCallback),
						TypeBuilderBase.CreateEventAccessor(internalEventName, onEventMethod,
							fieldName, publicDelegateType, false, implementationMember, explicitInterfaceCast, checkImplementationForNull, onEventChangedMethodName, internalEventCallback ?? TypeBuilderBase.DefaultCreateInternalEventCallback)
					} ) );
		}

		/// <summary>
		/// For example, isAdd true with internal event x.EventInternal and sink this.OnEvent yields
		/// x.EventInternal += this.OnEvent;
		/// </summary>
		private static StatementSyntax CreateInternalEvent( bool isAdd, ExpressionSyntax internalEventExpression, ExpressionSyntax privateEventSinkExpression )
		{
			ExpressionSyntax left, right;
			left = internalEventExpression;
			right = privateEventSinkExpression;

			return SyntaxFactory.ExpressionStatement(
				SyntaxFactory.AssignmentExpression( isAdd ? SyntaxKind.AddAssignmentExpression : SyntaxKind.SubtractAssignmentExpression, left, right ) );
		}

		/// <summary>
		/// Builds one accessor that keeps the public delegate in fieldName and hooks the internal
		/// event only on null transitions. First subscriber: oldValue is null and the field becomes
		/// non-null, so the add test passes and this.OnEvent is attached; a second subscriber finds
		/// oldValue non-null and skips it. Removing the last subscriber makes the field null while
		/// oldValue is non-null, so the handler is detached. The internal event therefore holds
		/// this wrapper's handler at most once.
		/// </summary>
		private static AccessorDeclarationSyntax CreateEventAccessor( string internalEventName, string onEventMethod,
			 string fieldName, TypeSyntax publicDelegateType, bool isAdd, string implementationMember, TypeSyntax explicitInterfaceCast = null, bool checkImplementationForNull = false, string onEventChangedMethodName = null, CreateInternalEventCallback callback = null )
		{
			List<StatementSyntax> statements = new List<StatementSyntax>();

			// oldValue has to be captured before the Combine/Remove assignment below, because the
			// transition test compares the field's old and new values.
			if ( !String.IsNullOrEmpty( internalEventName ) )
			{
				// var oldValue = this.Event;
				statements.Add(
					GeneratorUtilities.CreateSingleVariableLocal( GeneratorUtilities.Var, "oldValue",
						SyntaxFactory.IdentifierName( fieldName ) ) );
			}

			// this.Event = (<type>)Delegate.Combine/Remove(this.Event, value)
			statements.Add( SyntaxFactory.ExpressionStatement( SyntaxFactory.AssignmentExpression(
								 SyntaxKind.SimpleAssignmentExpression,
									 SyntaxFactory.IdentifierName( fieldName ),
									 SyntaxFactory.CastExpression( publicDelegateType,
									   SyntaxFactory.InvocationExpression( SyntaxFactory.MemberAccessExpression(
										 SyntaxKind.SimpleMemberAccessExpression, SyntaxFactory.MemberAccessExpression(
											 SyntaxKind.SimpleMemberAccessExpression,
											 SyntaxFactory.IdentifierName( "System" ), SyntaxFactory.IdentifierName( "Delegate" ) ),
											 SyntaxFactory.IdentifierName( isAdd ? "Combine" : "Remove" ) ) ).
												WithArgumentList( GeneratorUtilities.ToArgumentList( SyntaxFactory.IdentifierName( fieldName ), SyntaxFactory.IdentifierName( "value" ) ) ) ) ) ) );


			// Without an internal event name the accessor only updates the field, and no
			// forwarding code is emitted.
			if ( !String.IsNullOrEmpty( internalEventName ) )
			{
				ExpressionSyntax implementationExpr, explicitExpr;

				// With the null check, the bare identifier is used so the member access matches
				// the bare null test added further down.
				if ( !checkImplementationForNull )
				{
					// this.ExternalObject
					implementationExpr = GeneratorUtilities.CreateThisOrBaseMemberAccess( implementationMember, true );
				}
				else
				{
					// ExternalObject
					implementationExpr = SyntaxFactory.IdentifierName( implementationMember );
				}

				// The uncast expression is kept for the OnEventChanged call, while explicitExpr
				// may gain the interface cast.
				ExpressionSyntax implementationExpression = implementationExpr;

				explicitExpr = implementationExpression;

				// The cast is parenthesized so the following member access applies to the cast
				// result and not just to the implementation member.
				if ( explicitInterfaceCast != null )
				{
					// ((IInvalidatable)this.ExternalObject)
					explicitExpr = SyntaxFactory.ParenthesizedExpression(
						SyntaxFactory.CastExpression( explicitInterfaceCast, explicitExpr ) );
				}

				// add:    if ( ( null != this.Event ) && ( null == oldValue ) )
				// remove: if ( ( null == this.Event ) && ( null != oldValue ) )
				BinaryExpressionSyntax ifTest = SyntaxFactory.BinaryExpression( SyntaxKind.LogicalAndExpression, GeneratorUtilities.EqualsNull( !isAdd, SyntaxFactory.IdentifierName( fieldName ) ), GeneratorUtilities.EqualsNull( isAdd, SyntaxFactory.IdentifierName( "oldValue" ) ) );

				// if ( null != this.ExternalObject ) // if we want to check we create an an & in between the ifTest and expression for null !=
				if ( checkImplementationForNull )
				{
					// The null test is appended with a short-circuit &&, so the implementation
					// member is only dereferenced when it is non-null.
					ifTest = SyntaxFactory.BinaryExpression( SyntaxKind.LogicalAndExpression, ifTest, GeneratorUtilities.EqualsNull( false, SyntaxFactory.IdentifierName( implementationMember ) ) );
				}

				// The callback gets the internal event accessed through explicitExpr and
				// this.OnEvent as the handler, and its statement is run only when the transition
				// test passes.
				statements.Add( SyntaxFactory.IfStatement( ifTest,
					callback(isAdd, 
          
						// this.ExternalObject.EventInternal
						// ((IInvalidatable)this.ExternalObject).Invalidated
						SyntaxFactory.MemberAccessExpression( SyntaxKind.SimpleMemberAccessExpression, explicitExpr, SyntaxFactory.IdentifierName( internalEventName ) ), 

						// this.OnEvent
						GeneratorUtilities.CreateThisOrBaseMemberAccess( onEventMethod, true ) ) ) );

				// this.OnEventChanged( "event" );
				if ( !String.IsNullOrEmpty( onEventChangedMethodName ) )
				{
					// This runs after every add or remove, not just on null transitions, and
					// passes the internal event name as a string literal.
					StatementSyntax changedStatement = SyntaxFactory.ExpressionStatement(
						GeneratorUtilities.CreateMethodInvocation( onEventChangedMethodName, implementationExpression, GeneratorUtilities.CreateLiteralExpression( internalEventName ) ) );

					if ( checkImplementationForNull )
					{
						changedStatement = SyntaxFactory.IfStatement( GeneratorUtilities.EqualsNull( false, SyntaxFactory.IdentifierName( implementationMember ) ), changedStatement );
					}

					statements.Add( changedStatement );
				}
			}

			// Statements are emitted in the order they were collected: capture oldValue, update
			// the field, the transition if, then the optional changed notification.
			return SyntaxFactory.AccessorDeclaration( isAdd ? SyntaxKind.AddAccessorDeclaration : SyntaxKind.RemoveAccessorDeclaration,
				SyntaxFactory.Block( SyntaxFactory.List( statements ) ) );
		}
		#endregion //CreateEventAccessors

		#region CreateIWidgetExternalObjectImpl

		// Similar to CreateIWidgetInternalObjectImpl below but for XF.
		protected MemberDeclarationSyntax[] CreateIWidgetExternalObjectImpl(INamedTypeSymbol symbol, bool isXamarinForms, params StatementSyntax[] getterStatements)
		{
			// Returns one explicit property of type object, named XFInternalObject or
			// InternalObject, that implements the external-object interface from
			// GetIWidgetExternalObjectType; the getter body is built from getterStatements.
			return new MemberDeclarationSyntax[]
			{
				SyntaxFactory.PropertyDeclaration( SyntaxFactory.PredefinedType(SyntaxFactory.Token( SyntaxKind.ObjectKeyword)), isXamarinForms ? "XFInternalObject" : "InternalObject").
				WithExplicitInterfaceSpecifier( SyntaxFactory.ExplicitInterfaceSpecifier( this.GetIWidgetExternalObjectType(isXamarinForms) ) ).
				WithAccessorList( GeneratorUtilities.CreatePropertyAccessors( SyntaxFactory.Block( getterStatements ) ) )
			};
		}

		#endregion //CreateIWidgetExternalObjectImpl

		#region CreateIWidgetInternalObjectImpl

		protected MemberDeclarationSyntax[] CreateIWidgetInternalObjectImpl( 
			StatementSyntax getterStatement, bool isXamarinForms )
		{
			// Counterpart of CreateIWidgetExternalObjectImpl: the explicit property is
			// XFExternalObject or ExternalObject, on the internal-object interface, and its getter
			// holds the single getterStatement.
			return new MemberDeclarationSyntax[]
			{
				SyntaxFactory.PropertyDeclaration( SyntaxFactory.PredefinedType(SyntaxFactory.Token( SyntaxKind.ObjectKeyword)), isXamarinForms ? "XFExternalObject" : ExternalObjectPropertyName).
				WithExplicitInterfaceSpecifier( SyntaxFactory.ExplicitInterfaceSpecifier( this.GetIWidgetInternalObjectType(isXamarinForms) ) ).
				WithAccessorList( GeneratorUtilities.CreatePropertyAccessors( SyntaxFactory.Block( getterStatement ) ) )
			};
		}
		#endregion //CreateIWidgetInternalObjectImpl

		#region CreateOnEventMethodBody

		/// <summary>
		/// Builds the default raise method body: it copies the delegate field into
		/// handlerVariableName and, when non-null, calls it with this and eventArgsParamExpression.
		/// Subclasses can override it to build a different body.
		/// </summary>
		protected virtual BlockSyntax CreateOnEventMethodBody( IEventSymbol symbol, string delegateFieldName, TypeSyntax eventArgsType, ExpressionSyntax eventArgsParamExpression, string handlerVariableName = "handler" )
		{
			return SyntaxFactory.Block(
				// var handler = this.delegateFieldName;
				GeneratorUtilities.CreateSingleVariableLocal( GeneratorUtilities.Var, handlerVariableName, SyntaxFactory.IdentifierName( delegateFieldName ) ),
				// if ( null != handler )
				//	handler(this, TRY_FIND_EVENT_ARGS);
				SyntaxFactory.IfStatement( GeneratorUtilities.EqualsNull( false, SyntaxFactory.IdentifierName( handlerVariableName ) ),
					SyntaxFactory.ExpressionStatement(
						SyntaxFactory.InvocationExpression( SyntaxFactory.IdentifierName( handlerVariableName ) ).WithArgumentList( GeneratorUtilities.ToArgumentList(
							 SyntaxFactory.ThisExpression(),
							 eventArgsParamExpression
						) ) ) ) );
		}
		#endregion //CreateOnEventMethodBody

		#region CreatePropertySyntax
		/// <summary>
		/// Builds the wrapper property in order: the modifiers and accessors, then the doc comment,
		/// then the attributes, then the reattached trivia, and finally the Description attribute.
		/// </summary>
		protected PropertyDeclarationSyntax CreatePropertySyntax( ISymbol originalSymbol, IGTypeSymbol propertyType, string newPropertyName, SyntaxList<AccessorDeclarationSyntax> accessors, SplitPropertyItem splitPropertyItem = null, DocumentationCommentTriviaSyntax splitPropertyDocComment = null )
		{
			// Modifiers depend on the original symbol's containing type and kind; see
			// GetNewMemberTokens.
			SyntaxTokenList newMemberTokens = GetNewMemberTokens( originalSymbol );

			// don't create the property until we've created the accessors and removed
			// the events from the accessors
			PropertyDeclarationSyntax newPropertyNode =
				 SyntaxFactory.PropertyDeclaration( propertyType.TypeSyntax, newPropertyName )
					.WithModifiers( newMemberTokens )
					.WithAccessorList( SyntaxFactory.AccessorList( accessors ) );

			// A split property with no splitPropertyDocComment ends up with no leading trivia.
			if ( splitPropertyItem == null )
			{
				// we don't want to update the documentation comment 
				// on the leading trivia for a split property
				newPropertyNode = Generator.WithDocumentCommentAndAttributes( originalSymbol,
					 newPropertyNode );
			}
			else if ( splitPropertyDocComment != null )
			{
				newPropertyNode = newPropertyNode.WithLeadingTrivia( SyntaxFactory.CarriageReturnLineFeed,
					 SyntaxFactory.Trivia( splitPropertyDocComment ) );
			}

			// Trivia is detached so the attribute lists added below are placed ahead of any doc
			// comment; it is reattached after AddAdditionalAttributes.
			SyntaxTriviaList leadingTrivia = newPropertyNode.GetLeadingTrivia();
			newPropertyNode = newPropertyNode.WithLeadingTrivia( SyntaxTriviaList.Empty );

			// Subclass attributes come first, then the split property's own attributes, then those
			// from AddAdditionalAttributes.
			AttributeListSyntax attrs = GetAdditionalPropertyAttributes( originalSymbol, propertyType, newPropertyName, splitPropertyItem );
			if ( attrs != null )
			{
				newPropertyNode = newPropertyNode.AddAttributeLists( attrs );
			}

			if ( splitPropertyItem != null )
			{
				// The split property's Info.Attributes is optional, so null is skipped.
				if ( splitPropertyItem.Info.Attributes != null )
					newPropertyNode = newPropertyNode.AddAttributeLists( splitPropertyItem.Info.Attributes );
			}

			// Called only after the trivia is cleared, so an override adding attributes here does
			// not have to handle the doc comment.
			newPropertyNode = this.AddAdditionalAttributes( originalSymbol, newPropertyName, newPropertyNode, splitPropertyItem );

			// add back in the non-doccomment trivia
			newPropertyNode = GeneratorUtilities.InsertLeadingTrivia( newPropertyNode, leadingTrivia );

			// Useful to add description attributes for properties.
			newPropertyNode = this.AddMemberDescription(originalSymbol, newPropertyName, newPropertyNode);

			// AddMemberDescription runs last because it reads the doc comment from the restored
			// leading trivia.
			return newPropertyNode;
		}

		/// <summary>
		/// Returning null, as the base does, adds no attribute list.
		/// </summary>
		protected virtual AttributeListSyntax GetAdditionalPropertyAttributes( ISymbol originalSymbol, IGTypeSymbol propertyType, string newPropertyName, SplitPropertyItem splitPropertyItem )
		{
			return null;
		}
		#endregion //CreatePropertySyntax

		#region GetIWidgetExternalObjectType

		/// <summary>
		/// Qualifies the interface name with the generator's CompilerServicesNamespace and picks
		/// the Xamarin.Forms variant when isXamarinForms is true.
		/// </summary>
		protected NameSyntax GetIWidgetExternalObjectType(bool isXamarinForms)
		{
			return SyntaxFactory.QualifiedName( this.Generator.CompilerServicesNamespace,
										SyntaxFactory.IdentifierName( isXamarinForms ? "IXFWidgetExternalObject": "IWidgetExternalObject" ) );
		}
		#endregion //GetIWidgetExternalObjectType

		#region GetIWidgetInternalObjectType

		/// <summary>
		/// Same shape as GetIWidgetExternalObjectType, but for the internal-object interface.
		/// </summary>
		protected NameSyntax GetIWidgetInternalObjectType( bool isXamarinForms )
		{
			return SyntaxFactory.QualifiedName( this.Generator.CompilerServicesNamespace,
										SyntaxFactory.IdentifierName( isXamarinForms ? "IXFWidgetInternalObject" : "IWidgetInternalObject" ) );
		}
		#endregion //GetIWidgetInternalObjectType

		#region GetNewMemberTokens

		/// <summary>
		/// The checks run in a fixed priority. Interface members get no modifiers, even when
		/// static, because that test comes first. Otherwise: static gives public static, an
		/// explicit interface implementation gives none, override gives public override, and
		/// anything else gives public.
		/// </summary>
		protected static SyntaxTokenList GetNewMemberTokens( ISymbol symbol )
		{
			SyntaxTokenList newMemberTokens;

			if ( symbol.ContainingType.TypeKind == TypeKind.Interface )
			{
				// interfaces have access to all members
				newMemberTokens = SyntaxFactory.TokenList();
			}
			else if ( symbol.IsStatic )
			{
				newMemberTokens = GeneratorUtilities.PublicStaticTokenList;
			}
			// We do not need visibility modifiers on explicit interfaces. 
			else if ( GeneratorUtilities.IsExplicitInterfaceImplementation( symbol ) )
			{
				newMemberTokens = SyntaxFactory.TokenList();
			}
			else if ( symbol.IsOverride )
			{
				newMemberTokens = GeneratorUtilities.PublicOverrideTokenList;
			}
			else
			{
				newMemberTokens = GeneratorUtilities.PublicTokenList;
			}

			return newMemberTokens;
		}
		#endregion //GetNewMemberTokens

		#region GetPublicTypeParameterList
		protected TypeParameterListSyntax GetPublicTypeParameterList( INamedTypeSymbol symbol )
		{
			// Returns null for a null symbol or one with no type arguments, so callers can pass
			// the result straight to a With method. Otherwise it builds the list from each
			// argument's Name.
			if ( symbol != null && symbol.TypeArguments.Length > 0 )
			{
				string[] names = symbol.TypeArguments.Select( p => p.Name ).ToArray();
				return GeneratorUtilities.ToTypeParameterList( names );
			}

			return null;
		}
		#endregion //GetPublicTypeParameterList

		#region GetRootINotifyPropertyChangedSymbol

		// We need to know if we are adding this anywhere in the hierarchy because it potentially means we need to override the event.
		//
		internal INamedTypeSymbol GetRootINotifyPropertyChangedSymbol( INamedTypeSymbol symbol, bool considerGeneratedTypesOnly )
		{
			// Walks from symbol up the BaseType chain and keeps overwriting lastTypeSymbol, so the
			// result is the most-base type that implements INotifyPropertyChanged. For C : B : A
			// where only A implements it, C and B also list it in AllInterfaces, and the final
			// value is A.
			INamedTypeSymbol baseTypeSymbol = symbol;
			INamedTypeSymbol lastTypeSymbol = null;

			// Returns null when the generator has no INotifyPropertyChanged symbol or no type in
			// the walked chain implements it.
			if ( this.Generator.INotifyPropertyChangedSymbol != null )
			{
				for ( ; baseTypeSymbol != null; baseTypeSymbol = baseTypeSymbol.BaseType )
				{
					// With considerGeneratedTypesOnly, the walk stops at the first type without
					// generator type info, so only the unbroken generated chain starting at symbol
					// is considered.
					if ( considerGeneratedTypesOnly && 
						this.Generator.GetTypeInfo( baseTypeSymbol ) == null )
						break;



					// this will weed out intermediary types that have the interface but don't add it
					if ( null != baseTypeSymbol.AllInterfaces.FirstOrDefault( s => s.Equals( this.Generator.INotifyPropertyChangedSymbol ) ) )
					{
						// once we find a type that needs to add the event, we no longer 
						// need to add it to derived types
						lastTypeSymbol = baseTypeSymbol;
					}
				}
			}

			return lastTypeSymbol;
		}
		#endregion //GetRootINotifyPropertyChangedSymbol

		#region GetTempLocalVariable
		/// <summary>
		/// used to get a unique local variable name
		/// </summary>
		protected internal static string GetTempLocalVariable( ISet<string> currentlyUsedNames, string preferredName )
		{
			// Appends 1, 2, and so on until the name is free. For example, with "handler" and
			// "handler1" used, the result is "handler2".
			if ( currentlyUsedNames.Contains( preferredName ) )
			{
				int i = 1;
				string candidate;

				do
				{
					candidate = preferredName + i++;
				} while ( currentlyUsedNames.Contains( candidate ) );

				preferredName = candidate;
			}

			// The chosen name is added to the caller's set, so later calls with the same set never
			// return it again.
			currentlyUsedNames.Add( preferredName );
			return preferredName;
		}
		#endregion //GetTempLocalVariable

		#region IsWidgetElement
		protected bool IsWidgetElement( INamedTypeSymbol symbol )
		{
			return ApiGenerator.IsWidgetElement( symbol );
		}
		#endregion //IsWidgetElement

		#region OnAfter/OnBefore CreateTypes

		internal virtual void OnAfterCreateTypes( CompilationBuilder builder )
		{
			// Ordering by Name keeps the generated output stable between runs, whatever order the
			// set holds the delegates in.
			foreach(INamedTypeSymbol d in this.DelegatesNeedingWrappers.OrderBy(d=>d.Name))
			{
				string wrapperClassName = DelegateWrapperBuilder.GetPropertyWrapperClassName(d);
				var wrapperClassDef = DelegateWrapperBuilder.CreateWrapper(this.Generator, wrapperClassName, d);
				// Members are sorted with the generator's comparer before the type is created, so
				// member order in the output is fixed too.
				wrapperClassDef.SortMembers( this.Generator.MemberItemComparer );

				// we only create these for widgets since the delegates are currently only used by widgets
				builder.AddType( this.DefaultNamespace, Generator.WithIfDef(d, wrapperClassDef.CreateType()), GeneratedTypeKind.MainPublicType );
			}
		}

		internal virtual void OnBeforeCreateTypes( CompilationBuilder builder )
		{
			// Empties the set at the start of each pass, so wrappers from an earlier pass are not
			// emitted again.
			this.DelegatesNeedingWrappers.Clear();
		}
		#endregion //OnAfter/OnBefore CreateTypes

		#region ProcessSuppressedType

		/// <summary>
		/// The base does nothing for suppressed types; subclasses may override it.
		/// </summary>
		internal virtual void ProcessSuppressedType( CompilationBuilder builder, INamedTypeSymbol symbol )
		{
		}
		#endregion //ProcessSuppressedType

		#region ShouldSealGeneratedType
		protected internal virtual bool ShouldSealGeneratedType( INamedTypeSymbol symbol )
		{
			// A null symbol gives false; otherwise the generated type is sealed exactly when the
			// original symbol is.
			return symbol != null && symbol.IsSealed;
		}
		#endregion //ShouldSealGeneratedType

		#endregion //Methods

		#endregion //Protected Members
	}

}
