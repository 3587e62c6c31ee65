using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Text;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Text;

namespace Infragistics.ApiGenerator
{
	internal static partial class GeneratorUtilities
	{
		/// <summary>
		/// The name of the PropertyChanged event declared in INotifyPropertyChanged.
		/// </summary>
		internal const string PropertyChangedEventName = "PropertyChanged";

		/// <summary>
		/// The name of the 'PropertyName' property declared in PropertyChangedEventArgs.
		/// </summary>
		internal const string PropertyChangedEventArgsPropertyName = "PropertyName";

		/// <summary>
		/// The name of the parameter for the OnPropertyChanged method declared in INotifyPropertyChanged.
		/// </summary>
		internal const string OnPropertyChangedParameterName = "propertyName";

		/// <summary>
		/// The name of the OnPropertyChanged method declared in INotifyPropertyChanged.
		/// </summary>
		internal const string OnPropertyChangedMethodName = "OnPropertyChanged";

		/// <summary>
		/// Represents an unspecified parameter.
		/// </summary>
		internal static readonly object Unspecified = new object();

		/// <summary>
		/// A preconstructed semicolon token.
		/// </summary>
		internal static readonly SyntaxToken Semicolon =
			SyntaxFactory.Token(SyntaxKind.SemicolonToken);

		/// <summary>
		/// A preconstructed void type.
		/// </summary>
		internal static readonly PredefinedTypeSyntax Void =
			SyntaxFactory.PredefinedType(SyntaxFactory.Token(SyntaxKind.VoidKeyword));

		/// <summary>
		/// A preconstructed bool type.
		/// </summary>
		internal static readonly PredefinedTypeSyntax Bool =
			SyntaxFactory.PredefinedType(SyntaxFactory.Token(SyntaxKind.BoolKeyword));

		/// <summary>
		/// A preconstructed string type.
		/// </summary>
		internal static readonly PredefinedTypeSyntax String =
			SyntaxFactory.PredefinedType(SyntaxFactory.Token(SyntaxKind.StringKeyword));

		/// <summary>
		/// A preconstructed double type.
		/// </summary>
		internal static readonly PredefinedTypeSyntax Double =
			SyntaxFactory.PredefinedType(SyntaxFactory.Token(SyntaxKind.DoubleKeyword));

		/// <summary>
		/// A preconstructed object type.
		/// </summary>
		internal static readonly PredefinedTypeSyntax Object =
			SyntaxFactory.PredefinedType(SyntaxFactory.Token(SyntaxKind.ObjectKeyword));

		/// <summary>
		/// A preconstructed int type.
		/// </summary>
		internal static readonly PredefinedTypeSyntax Int =
			SyntaxFactory.PredefinedType(SyntaxFactory.Token(SyntaxKind.IntKeyword));

		/// <summary>
		/// A preconstructed IntPtr type.
		/// </summary>
		internal static readonly NameSyntax IntPtr =
			SyntaxFactory.ParseName("System.IntPtr");

		/// <summary>
		/// Preconstructed modifier token lists.
		/// </summary>
		internal static readonly SyntaxTokenList PartialTokenList = 
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.PartialKeyword));
		internal static readonly SyntaxTokenList RefTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.RefKeyword));
		internal static readonly SyntaxTokenList StaticPartialTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.StaticKeyword),
				SyntaxFactory.Token(SyntaxKind.PartialKeyword));
		internal static readonly SyntaxTokenList PrivateTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.PrivateKeyword));
		internal static readonly SyntaxTokenList PrivateReadOnlyTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.PrivateKeyword),
				SyntaxFactory.Token(SyntaxKind.ReadOnlyKeyword));
		internal static readonly SyntaxTokenList PublicPartialTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.PublicKeyword),
				SyntaxFactory.Token(SyntaxKind.PartialKeyword));
		internal static readonly SyntaxTokenList PublicSealedPartialTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.PublicKeyword),
				SyntaxFactory.Token(SyntaxKind.SealedKeyword),
				SyntaxFactory.Token(SyntaxKind.PartialKeyword));
		internal static readonly SyntaxTokenList PublicAbstractPartialTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.PublicKeyword),
				SyntaxFactory.Token(SyntaxKind.AbstractKeyword),
				SyntaxFactory.Token(SyntaxKind.PartialKeyword));
		internal static readonly SyntaxTokenList PublicTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.PublicKeyword));
		internal static readonly SyntaxTokenList PublicOverrideTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.PublicKeyword),
				SyntaxFactory.Token(SyntaxKind.OverrideKeyword));
		internal static readonly SyntaxTokenList PublicStaticTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.PublicKeyword),
				SyntaxFactory.Token(SyntaxKind.StaticKeyword));
		internal static readonly SyntaxTokenList PublicStaticReadOnlyTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.PublicKeyword),
				SyntaxFactory.Token(SyntaxKind.StaticKeyword),
				SyntaxFactory.Token(SyntaxKind.ReadOnlyKeyword));
		internal static readonly SyntaxTokenList PrivateStaticTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.PrivateKeyword),
				SyntaxFactory.Token(SyntaxKind.StaticKeyword));
		internal static readonly SyntaxTokenList PrivateStaticReadOnlyTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.PrivateKeyword),
				SyntaxFactory.Token(SyntaxKind.StaticKeyword),
				SyntaxFactory.Token(SyntaxKind.ReadOnlyKeyword));
		internal static readonly SyntaxTokenList ProtectedTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.ProtectedKeyword));
		internal static readonly SyntaxTokenList ProtectedVirtualTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.ProtectedKeyword),
				SyntaxFactory.Token(SyntaxKind.VirtualKeyword));
		internal static readonly SyntaxTokenList ProtectedOverrideTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.ProtectedKeyword),
				SyntaxFactory.Token(SyntaxKind.OverrideKeyword));
		internal static readonly SyntaxTokenList StaticTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.StaticKeyword));
		internal static readonly SyntaxTokenList InternalTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.InternalKeyword));
		internal static readonly SyntaxTokenList InternalPartialTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.InternalKeyword),
				SyntaxFactory.Token(SyntaxKind.PartialKeyword));
		internal static readonly SyntaxTokenList InternalStaticTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.InternalKeyword),
				SyntaxFactory.Token(SyntaxKind.StaticKeyword));
		internal static readonly SyntaxTokenList InternalStaticReadOnlyTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.InternalKeyword),
				SyntaxFactory.Token(SyntaxKind.StaticKeyword),
				SyntaxFactory.Token(SyntaxKind.ReadOnlyKeyword));
		internal static readonly SyntaxTokenList InternalReadOnlyTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.InternalKeyword),
				SyntaxFactory.Token(SyntaxKind.ReadOnlyKeyword));
		internal static readonly SyntaxTokenList InternalVirtualTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.InternalKeyword),
				SyntaxFactory.Token(SyntaxKind.VirtualKeyword));
		internal static readonly SyntaxTokenList InternalAbstractTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.InternalKeyword),
				SyntaxFactory.Token(SyntaxKind.AbstractKeyword));
		internal static readonly SyntaxTokenList InternalAbstractOverrideTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.InternalKeyword),
				SyntaxFactory.Token(SyntaxKind.AbstractKeyword),
				SyntaxFactory.Token(SyntaxKind.OverrideKeyword));
		internal static readonly SyntaxTokenList InternalOverrideTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.InternalKeyword),
				SyntaxFactory.Token(SyntaxKind.OverrideKeyword));
		internal static readonly SyntaxTokenList InternalProtectedTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.InternalKeyword),
				SyntaxFactory.Token(SyntaxKind.ProtectedKeyword));
		internal static readonly SyntaxTokenList InternalProtectedVirtualTokenList =
			SyntaxFactory.TokenList(
				SyntaxFactory.Token(SyntaxKind.InternalKeyword),
				SyntaxFactory.Token(SyntaxKind.ProtectedKeyword),
				SyntaxFactory.Token(SyntaxKind.VirtualKeyword));

		/// <summary>
		/// A preconstructed INotifyPropertyChanged type.
		/// </summary>
		internal static readonly NameSyntax INotifyPropertyChangedInterface =
			SyntaxFactory.ParseName("System.ComponentModel.INotifyPropertyChanged");

		/// <summary>
		/// A preconstructed PropertyChangedEventArgs type.
		/// </summary>
		internal static readonly NameSyntax PropertyChangedEventArgs =
			SyntaxFactory.ParseName("System.ComponentModel.PropertyChangedEventArgs");

		/// <summary>
		/// A preconstructed PropertyChangedEventHandler type.
		/// </summary>
		internal static readonly NameSyntax PropertyChangedEventHandler =
			SyntaxFactory.ParseName("System.ComponentModel.PropertyChangedEventHandler");

		/// <summary>
		/// A preconstructed WeakReference type.
		/// </summary>
		internal static readonly NameSyntax WeakReference =
			SyntaxFactory.ParseName("System.WeakReference");

		/// <summary>
		/// A preconstructed var type.
		/// </summary>
		internal static readonly TypeSyntax Var =
			SyntaxFactory.IdentifierName("var");

		/// <summary>
		/// A preconstructed null literal.
		/// </summary>
		internal static readonly LiteralExpressionSyntax Null =
			SyntaxFactory.LiteralExpression(SyntaxKind.NullLiteralExpression);

		/// <summary>
		/// A preconstructed System.Type type.
		/// </summary>
		internal static readonly NameSyntax SystemType =
			SyntaxFactory.ParseName("System.Type");

		/// <summary>
		/// A preconstructed ref keyword.
		/// </summary>
		internal static readonly SyntaxToken RefToken =
			SyntaxFactory.Token(SyntaxKind.RefKeyword);

		/// <summary>
		/// A preconstructed out keyword.
		/// </summary>
		internal static readonly SyntaxToken OutToken =
			SyntaxFactory.Token(SyntaxKind.OutKeyword);

		/// <summary>
		/// Inserts a trivia at the beginning of the leading trivia of a node.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="node"></param>
		/// <param name="trivia"></param>
		/// <returns></returns>
		public static T InsertLeadingTrivia<T>(
			this T node, SyntaxTrivia trivia)
			where T : SyntaxNode
		{
			SyntaxTriviaList triviaList = node.GetLeadingTrivia();
			SyntaxTriviaList newTriviaList = triviaList.Insert(0, trivia);
			return node.WithLeadingTrivia(newTriviaList);
		}

		/// <summary>
		/// Inserts a set of trivias at the beginning of the leading trivia of a node.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="node"></param>
		/// <param name="trivia"></param>
		/// <returns></returns>
		public static T InsertLeadingTrivia<T>(
			this T node, SyntaxTriviaList trivia)
			where T : SyntaxNode
		{
			SyntaxTriviaList triviaList = node.GetLeadingTrivia();
			SyntaxTriviaList newTriviaList = triviaList.InsertRange(0, trivia);
			return node.WithLeadingTrivia(newTriviaList);
		}

		/// <summary>
		/// Adds an attribute list to a node.
		/// </summary>
		/// <param name="node"></param>
		/// <param name="attributeLists"></param>
		/// <returns></returns>
		internal static SyntaxNode AddAttributeLists(
			SyntaxNode node, AttributeListSyntax[] attributeLists)
		{
			switch (node.Kind())
			{
				case SyntaxKind.ClassDeclaration:
					ClassDeclarationSyntax classDeclaration = (ClassDeclarationSyntax)node;
					return classDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.StructDeclaration:
					StructDeclarationSyntax structDeclaration = (StructDeclarationSyntax)node;
					return structDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.InterfaceDeclaration:
					InterfaceDeclarationSyntax interfaceDeclaration = (InterfaceDeclarationSyntax)node;
					return interfaceDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.EnumDeclaration:
					EnumDeclarationSyntax enumDeclaration = (EnumDeclarationSyntax)node;
					return enumDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.ConstructorDeclaration:
					ConstructorDeclarationSyntax constructorDeclaration = (ConstructorDeclarationSyntax)node;
					return constructorDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.FieldDeclaration:
					FieldDeclarationSyntax fieldDeclaration = (FieldDeclarationSyntax)node;
					return fieldDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.EventFieldDeclaration:
					EventFieldDeclarationSyntax eventFieldDeclaration = (EventFieldDeclarationSyntax)node;
					return eventFieldDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.PropertyDeclaration:
					PropertyDeclarationSyntax propertyDeclaration = (PropertyDeclarationSyntax)node;
					return propertyDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.MethodDeclaration:
					MethodDeclarationSyntax methodDeclaration = (MethodDeclarationSyntax)node;
					return methodDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.EventDeclaration:
					EventDeclarationSyntax eventDeclaration = (EventDeclarationSyntax)node;
					return eventDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.ConversionOperatorDeclaration:
					ConversionOperatorDeclarationSyntax conversionOperatorDeclaration =
						(ConversionOperatorDeclarationSyntax)node;
					return conversionOperatorDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.EnumMemberDeclaration:
					EnumMemberDeclarationSyntax enumMemberDeclaration = (EnumMemberDeclarationSyntax)node;
					return enumMemberDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.OperatorDeclaration:
					OperatorDeclarationSyntax operatorDeclaration = (OperatorDeclarationSyntax)node;
					return operatorDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.IndexerDeclaration:
					IndexerDeclarationSyntax indexerDeclaration =
						(IndexerDeclarationSyntax)node;
					return indexerDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.DelegateDeclaration:
					DelegateDeclarationSyntax delegateDeclaration =
						(DelegateDeclarationSyntax)node;
					return delegateDeclaration.AddAttributeLists(attributeLists);
				case SyntaxKind.DestructorDeclaration:
					DestructorDeclarationSyntax destructorDeclaration =
						(DestructorDeclarationSyntax)node;
					return destructorDeclaration.AddAttributeLists(attributeLists);
				default:
					return node;
			}
		}

		/// <summary>
		/// Adds an #endif statement to a list of nodes.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="items"></param>
		internal static void AddEndIf<T>(IList<T> items)
			where T : SyntaxNode
		{
			// Both AddEndIf overloads assume a non-empty list; an empty list throws on index -1.
			// The #endif goes after the last item so a block opened by AddIf is closed after it.
			items[items.Count - 1] = items[items.Count - 1].AddTrailingTrivia(CreateEndIfDirective());
		}

		/// <summary>
		/// Adds an #endif statement to a list of tokens.
		/// </summary>
		/// <param name="items"></param>
		internal static void AddEndIf(IList<SyntaxToken> items)
		{
			items[items.Count - 1] = items[items.Count - 1].AddTrailingTrivia(CreateEndIfDirective());
		}

		/// <summary>
		/// Adds an #if statement to a list of nodes.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="items"></param>
		/// <param name="ifExpression"></param>
		internal static void AddIf<T>(IList<T> items, ExpressionSyntax ifExpression)
			where T : SyntaxNode
		{
			if (ifExpression != null)
			{
				// The #if is added to the end of the last item's leading trivia, so it sits
				// directly before that item's text and after any comments it already has.
				items[items.Count - 1] = items[items.Count - 1].AddLeadingTrivia(CreateIfDirective(ifExpression));
			}
		}

		/// <summary>
		/// Adds an #if statement to a list of tokens.
		/// </summary>
		/// <param name="items"></param>
		/// <param name="ifExpression"></param>
		internal static void AddIf(IList<SyntaxToken> items, ExpressionSyntax ifExpression)
		{
			if (ifExpression != null)
			{
				items[items.Count - 1] = items[items.Count - 1].AddLeadingTrivia(CreateIfDirective(ifExpression));
			}
		}

		/// <summary>
		/// Adds a trivia to the end of the leading trivia of a node.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="node"></param>
		/// <param name="trivia"></param>
		/// <returns></returns>
		public static T AddLeadingTrivia<T>(this T node, SyntaxTrivia trivia)
			where T : SyntaxNode
		{
			SyntaxTriviaList triviaList = node.GetLeadingTrivia();
			SyntaxTriviaList newTriviaList = triviaList.Add(trivia);
			return node.WithLeadingTrivia(newTriviaList);
		}

		/// <summary>
		/// Adds trivias to the end of the leading trivia of a token.
		/// </summary>
		/// <param name="trivia"></param>
		/// <returns></returns>
		public static SyntaxToken AddLeadingTrivia(this SyntaxToken node, SyntaxTriviaList trivia)
		{
			SyntaxTriviaList triviaList = node.LeadingTrivia;
			SyntaxTriviaList newTriviaList = triviaList.AddRange(trivia);
			return node.WithLeadingTrivia(newTriviaList);
		}

		/// <summary>
		/// Adds trivias to the end of the leading trivia of a node.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="node"></param>
		/// <param name="trivia"></param>
		/// <returns></returns>
		public static T AddLeadingTrivia<T>(this T node, SyntaxTriviaList trivia)
			where T : SyntaxNode
		{
			SyntaxTriviaList triviaList = node.GetLeadingTrivia();
			SyntaxTriviaList newTriviaList = triviaList.AddRange(trivia);
			return node.WithLeadingTrivia(newTriviaList);
		}

		/// <summary>
		/// Adds an opening region trivia to the beginning of the leading trivia of a node.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="node"></param>
		/// <param name="label"></param>
		/// <returns></returns>
		public static T AddOpenRegion<T>(this T node, string label)
			where T : SyntaxNode
		{
			SyntaxTriviaList triviaList = node.GetLeadingTrivia();
			SyntaxTrivia regionTrivia = CreateOpenRegion(label);
			// A line break is added after the #region only when the existing leading trivia does
			// not already begin with an end-of-line trivia.
			if (triviaList.Count == 0 || triviaList.First().Kind() != SyntaxKind.EndOfLineTrivia)
			{
				return node.InsertLeadingTrivia(SyntaxFactory.TriviaList(regionTrivia, SyntaxFactory.CarriageReturnLineFeed));
			}
			else
			{
				return node.InsertLeadingTrivia(regionTrivia);
			}
		}

		/// <summary>
		/// Adds a trivia to the end of the trailing trivia of a node.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="node"></param>
		/// <param name="trivia"></param>
		/// <returns></returns>
		public static T AddTrailingTrivia<T>(this T node, SyntaxTrivia trivia) where T : SyntaxNode
		{
			SyntaxTriviaList triviaList = node.GetTrailingTrivia();
			SyntaxTriviaList newTriviaList = triviaList.Add(trivia);
			return node.WithTrailingTrivia(newTriviaList);
		}

		/// <summary>
		/// Adds a trivia list to the end of the trailing trivia of a token.
		/// </summary>
		/// <param name="node"></param>
		/// <param name="trivia"></param>
		/// <returns></returns>
		public static SyntaxToken AddTrailingTrivia(this SyntaxToken node, SyntaxTriviaList trivia)
		{
			SyntaxTriviaList triviaList = node.TrailingTrivia;
			SyntaxTriviaList newTriviaList = triviaList.AddRange(trivia);
			return node.WithTrailingTrivia(newTriviaList);
		}

		/// <summary>
		/// Adds a trivia list to the end of the trailing trivia of a node.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="node"></param>
		/// <param name="trivia"></param>
		/// <returns></returns>
		public static T AddTrailingTrivia<T>(this T node, SyntaxTriviaList trivia) where T : SyntaxNode
		{
			SyntaxTriviaList triviaList = node.GetTrailingTrivia();
			SyntaxTriviaList newTriviaList = triviaList.AddRange(trivia);
			return node.WithTrailingTrivia(newTriviaList);
		}

		/// <summary>
		/// Adds a closing region trivia to the end of the trailing trivia of a node.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="node"></param>
		/// <param name="label"></param>
		/// <returns></returns>
		public static T AddCloseRegion<T>(this T node, string label)
			where T : SyntaxNode
		{
			T output = node.AddTrailingTrivia(CreateCloseRegion(label));
			output = output.AddTrailingTrivia(SyntaxFactory.CarriageReturnLineFeed);
			return output;
		}

		/// <summary>
		/// Given two syntax nodes, determines whether the nodes or the visual representation of 
		/// the nodes match.
		/// </summary>
		/// <typeparam name="T">The specific kind of syntax node being compared.</typeparam>
		/// <param name="first">The first syntax node to compare.</param>
		/// <param name="second">The second syntax node to compare.</param>
		/// <returns>True if the nodes are equivalent, false if they are not.</returns>
		internal static bool AreEquivalent<T>(T first, T second) where T : SyntaxNode
		{
			// The '==' operator checks for referential equality.
			return first == second || (first != null && first.IsEquivalentTo(second));
		}

		/// <summary>
		/// Creates an 'as' expression (as in 'A as B').
		/// </summary>
		/// <param name="left"></param>
		/// <param name="right"></param>
		/// <returns></returns>
		internal static BinaryExpressionSyntax As(this ExpressionSyntax left, ExpressionSyntax right)
		{
			return SyntaxFactory.BinaryExpression(SyntaxKind.AsExpression, left, right);
		}

		/// <summary>
		/// Creates an assignment expression (as in 'A = B').
		/// </summary>
		/// <param name="left"></param>
		/// <param name="right"></param>
		/// <returns></returns>
		internal static ExpressionSyntax Assign(this ExpressionSyntax left, ExpressionSyntax right)
		{
			return SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression, left, right);
		}

		/// <summary>
		/// Creates an assignment expression (as in 'A = B').
		/// </summary>
		/// <param name="right"></param>
		/// <param name="left"></param>
		/// <returns></returns>
		internal static ExpressionSyntax AssignTo(this ExpressionSyntax right, ExpressionSyntax left)
		{
			return SyntaxFactory.AssignmentExpression(SyntaxKind.SimpleAssignmentExpression, left, right);
		}

		/// <summary>
		/// Determines whether a member can access another member based on its accessibility.
		/// </summary>
		/// <param name="accessorScope">The member doing the access.</param>
		/// <returns>True to indicate that the value is visible, false if the value is 
		/// not visible, and null if the condition is conditional on where the member
		/// is to be accessed.</returns>
		internal static bool? CanAccess(Accessibility accessorScope)
		{
			switch (accessorScope)
			{
				case Accessibility.Public:
				case Accessibility.Internal:
				case Accessibility.ProtectedOrInternal:
					// public, internal, and protected internal members are always visible.
					return true;
				// Enum constants report NotApplicable and are always visible.
				case Accessibility.NotApplicable:
					// Contsant values declared in an enum are NotApplicable because they are always
					// visible.
					return true;
				case Accessibility.Protected:
					// protected members are visible depending on where they are accessed.
					return null;
				case Accessibility.Private:
				default:
					return false;
			}
		}

		/// <summary>
		/// Converts a string in CamelCase to spaces.
		/// </summary>
		/// <param name="text"></param>
		internal static string CamelCaseToSpaces(string text)
		{
			StringBuilder sb = new StringBuilder();
			foreach (char c in text)
			{
				// A space goes before each uppercase letter except the first, so "FontSize"
				// becomes "Font Size" and "ABC" becomes "A B C".
				if (Char.IsUpper(c) && sb.Length > 0)
				{
					sb.Append(' ');
				}
				sb.Append(c);
			}
			return sb.ToString();
		}

		/// <summary>
		/// Creates a syntax node representing an array type.
		/// </summary>
		/// <param name="type"></param>
		/// <returns></returns>
		internal static ArrayTypeSyntax CreateArray(TypeSyntax type)
		{
			return
				SyntaxFactory.ArrayType(
					type,
					SyntaxFactory.SingletonList(
						SyntaxFactory.ArrayRankSpecifier(
							SyntaxFactory.SingletonSeparatedList<ExpressionSyntax>(
								SyntaxFactory.OmittedArraySizeExpression()))));
		}

		/// <summary>
		/// Creates an #endregion trivia.
		/// </summary>
		/// <returns></returns>
		internal static SyntaxTrivia CreateCloseRegion(string message)
		{
			EndRegionDirectiveTriviaSyntax endRegionTrivia =
				SyntaxFactory.EndRegionDirectiveTrivia(true)
					.WithLeadingTrivia(SyntaxFactory.Tab);
			// With a message, it becomes a comment after the #endregion keyword, for example
			// "#endregion //Label".
			if (!string.IsNullOrEmpty(message))
			{
				endRegionTrivia =
					endRegionTrivia.WithEndRegionKeyword(
						SyntaxFactory.Token(
							SyntaxFactory.TriviaList(),
							SyntaxKind.EndRegionKeyword,
							SyntaxFactory.TriviaList(SyntaxFactory.Space, SyntaxFactory.Comment("//" + message))));
			}
			return SyntaxFactory.Trivia(endRegionTrivia);
		}

		/// <summary>
		/// Creates a dictionary type.
		/// </summary>
		/// <param name="tKey"></param>
		/// <param name="tValue"></param>
		/// <param name="isConcurrent"></param>
		/// <returns></returns>
		internal static QualifiedNameSyntax CreateDictionaryType(TypeSyntax tKey, TypeSyntax tValue, bool isConcurrent)
		{
			return CreateDictionaryType(
				tKey, 
				tValue,
				isConcurrent ? "Concurrent" : "Generic",
				isConcurrent ? "ConcurrentDictionary" : "Dictionary");
		}

		/// <summary>
		/// Creates an IDictionary type.
		/// </summary>
		/// <param name="tKey"></param>
		/// <param name="tValue"></param>
		/// <returns></returns>
		internal static QualifiedNameSyntax CreateIDictionaryType(TypeSyntax tKey, TypeSyntax tValue)
		{
			return CreateDictionaryType(
				tKey,
				tValue,
				"Generic",
				"IDictionary");
		}

		/// <summary>
		/// Creates a dictionary type.
		/// </summary>
		/// <param name="tKey"></param>
		/// <param name="tValue"></param>
		/// <param name="collectionSubNamespace"></param>
		/// <param name="dictionaryType"></param>
		/// <returns></returns>
		private static QualifiedNameSyntax CreateDictionaryType(
			TypeSyntax tKey, TypeSyntax tValue,
			string collectionSubNamespace, 
			string dictionaryType)
		{
			return
				SyntaxFactory.QualifiedName(
					SyntaxFactory.QualifiedName(
						SyntaxFactory.QualifiedName(
							SyntaxFactory.IdentifierName("System"),
							SyntaxFactory.IdentifierName("Collections")),
						SyntaxFactory.IdentifierName(collectionSubNamespace)),
					SyntaxFactory.GenericName(SyntaxFactory.Identifier(dictionaryType))
						.WithTypeArgumentList(
							SyntaxFactory.TypeArgumentList(
								SyntaxFactory.SeparatedList<TypeSyntax>(new TypeSyntax[] { tKey, tValue }))));
		}

		/// <summary>
		/// Creates a #endif directive.
		/// </summary>
		/// <returns></returns>
		internal static SyntaxTriviaList CreateEndIfDirective()
		{
			return SyntaxFactory.TriviaList(
				SyntaxFactory.CarriageReturnLineFeed,
				SyntaxFactory.Trivia(SyntaxFactory.EndIfDirectiveTrivia(true)),
				SyntaxFactory.CarriageReturnLineFeed);
		}

		/// <summary>
		/// Returns a Func&lt;...> syntax.
		/// </summary>
		/// <param name="arguments">The arguments of the function, followed by the result.</param>
		/// <returns></returns>
		internal static QualifiedNameSyntax CreateFuncType(params TypeSyntax[] arguments)
		{
			// Func needs at least a result type, so null or empty arguments are rejected.
			if (arguments == null || arguments.Length < 1)
			{
				throw new ArgumentException("A Func must have at least 1 parameter");
			}
			return
				SyntaxFactory.QualifiedName(
					SyntaxFactory.IdentifierName("System"),
					SyntaxFactory.GenericName(SyntaxFactory.Identifier("Func"))
						.WithTypeArgumentList(
							SyntaxFactory.TypeArgumentList(
								SyntaxFactory.SeparatedList<TypeSyntax>(arguments))));
		}

		/// <summary>
		/// Creates an #if directive.
		/// </summary>
		/// <param name="constant"></param>
		/// <returns></returns>
		internal static SyntaxTriviaList CreateIfDirective(ExpressionSyntax constant)
		{
			return SyntaxFactory.TriviaList(
				SyntaxFactory.Trivia(SyntaxFactory.IfDirectiveTrivia(constant, true, true, true)),
				SyntaxFactory.CarriageReturnLineFeed);
		}

		/// <summary>
		/// Creates an IList&lt;...> syntax.
		/// </summary>
		/// <param name="tItem"></param>
		/// <returns></returns>
		internal static QualifiedNameSyntax CreateIListType(TypeSyntax tItem)
		{
			return
				SyntaxFactory.QualifiedName(
					SyntaxFactory.QualifiedName(
						SyntaxFactory.QualifiedName(
							SyntaxFactory.IdentifierName("System"), 
							SyntaxFactory.IdentifierName("Collections")),
						SyntaxFactory.IdentifierName("Generic")),
					SyntaxFactory.GenericName(SyntaxFactory.Identifier("IList"))
						.WithTypeArgumentList(
							SyntaxFactory.TypeArgumentList(
								SyntaxFactory.SingletonSeparatedList(tItem)
							)
						));
		}

		/// <summary>
		/// Creates an invocation expression.
		/// </summary>
		/// <param name="expression"></param>
		/// <param name="arguments"></param>
		/// <returns></returns>
		internal static InvocationExpressionSyntax CreateInvocationExpression(
			ExpressionSyntax expression, params ArgumentSyntax[] arguments)
		{
			ArgumentListSyntax argumentList;
			if (arguments == null || arguments.Length == 0)
			{
				argumentList = SyntaxFactory.ArgumentList();
			}
			else
			{
				argumentList = SyntaxFactory.ArgumentList(SyntaxFactory.SeparatedList(arguments));
			}
			return SyntaxFactory.InvocationExpression(expression, argumentList);
		}

		/// <summary>
		/// Creates a literal expression.
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		internal static LiteralExpressionSyntax CreateLiteralExpression(bool value)
		{
			return SyntaxFactory.LiteralExpression(value ? SyntaxKind.TrueLiteralExpression : SyntaxKind.FalseLiteralExpression);
		}

		/// <summary>
		/// Creates a literal expression.
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		internal static LiteralExpressionSyntax CreateLiteralExpression(string value)
		{
			return SyntaxFactory.LiteralExpression(SyntaxKind.StringLiteralExpression, SyntaxFactory.Literal(value));
		}

		/// <summary>
		/// Creates a literal expression.
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		internal static LiteralExpressionSyntax CreateLiteralExpression(int value)
		{
			return SyntaxFactory.LiteralExpression(SyntaxKind.NumericLiteralExpression, SyntaxFactory.Literal(value));
		}

		/// <summary>
		/// Creates a method invocation expression.
		/// </summary>
		/// <param name="methodName"></param>
		/// <param name="expression"></param>
		/// <param name="arguments"></param>
		/// <returns></returns>
		internal static InvocationExpressionSyntax CreateMethodInvocation(
			string methodName, ExpressionSyntax expression, params ExpressionSyntax[] arguments)
		{
			return
				SyntaxFactory.InvocationExpression(
					SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, expression, SyntaxFactory.IdentifierName(methodName)),
					arguments == null ? SyntaxFactory.ArgumentList() : ToArgumentList(arguments));
		}

		/// <summary>
		/// Creates a #region trivia.
		/// </summary>
		/// <returns></returns>
		internal static SyntaxTrivia CreateOpenRegion(string message)
		{
			RegionDirectiveTriviaSyntax regionTrivia =
				SyntaxFactory.RegionDirectiveTrivia(true)
					.WithLeadingTrivia(SyntaxFactory.Tab);
			// With a message, it becomes the preprocessing text after #region, for example
			// "#region Label".
			if (!string.IsNullOrEmpty(message))
			{
				regionTrivia =
					regionTrivia.WithEndOfDirectiveToken(
						SyntaxFactory.Token(
							SyntaxFactory.TriviaList(SyntaxFactory.Space, SyntaxFactory.PreprocessingMessage(message)),
							SyntaxKind.EndOfDirectiveToken,
							SyntaxFactory.TriviaList()));
			}
			return SyntaxFactory.Trivia(regionTrivia);
		}

		/// <summary>
		/// Returns a partial method declaration.
		/// </summary>
		/// <param name="name"></param>
		/// <returns></returns>
		internal static MethodDeclarationSyntax CreatePartialMethod(string name, bool isStatic = false)
		{
			return
				SyntaxFactory.MethodDeclaration(Void, name)
					.WithModifiers(isStatic ? StaticPartialTokenList : PartialTokenList)
					.WithSemicolonToken(Semicolon);
		}

		/// <summary>
		/// Creates an AccessorListSyntax syntax.
		/// </summary>
		/// <param name="getterBlock"></param>
		/// <param name="setterBlock"></param>
		/// <returns></returns>
		internal static AccessorListSyntax CreatePropertyAccessors(
			BlockSyntax getterBlock, BlockSyntax setterBlock)
		{
			AccessorListSyntax accessorList = SyntaxFactory.AccessorList();
			if (getterBlock != null)
			{
				accessorList = accessorList.AddAccessors(SyntaxFactory.AccessorDeclaration(SyntaxKind.GetAccessorDeclaration, getterBlock));
			}
			if (setterBlock != null)
			{
				accessorList = accessorList.AddAccessors(SyntaxFactory.AccessorDeclaration(SyntaxKind.SetAccessorDeclaration, setterBlock));
			}
			return accessorList;
		}


		/// <summary>
		/// Creates an member access expression.
		/// </summary>
		/// <param name="expression"></param>
		/// <param name="name"></param>
		/// <returns></returns>
		internal static MemberAccessExpressionSyntax CreateSimpleMemberAccess(ExpressionSyntax expression, string name)
		{
			return SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, expression, SyntaxFactory.IdentifierName(name));
		}

		/// <summary>
		/// Creates an member access expression.
		/// </summary>
		/// <param name="expression"></param>
		/// <param name="names"></param>
		/// <returns></returns>
		internal static MemberAccessExpressionSyntax CreateSimpleMemberAccess(string expression, params string[] names)
		{
			// names must hold at least one element; "a", "b", "c" produces a.b.c.
			MemberAccessExpressionSyntax memberAccessExpression = CreateSimpleMemberAccess(SyntaxFactory.IdentifierName(expression), names[0]);
			for (int i = 1; i < names.Length; ++i)
			{
				memberAccessExpression = CreateSimpleMemberAccess(memberAccessExpression, names[i]);
			}
			return memberAccessExpression;
		}

		/// <summary>
		/// Creates a FieldDeclarationSyntax with 1 variable.
		/// </summary>
		/// <param name="type"></param>
		/// <param name="name"></param>
		/// <param name="equalsValueSyntax"></param>
		/// <returns></returns>
		internal static FieldDeclarationSyntax CreateSingleVariableField(
			TypeSyntax type, string name, ExpressionSyntax equalsValueSyntax = null)
		{
			VariableDeclaratorSyntax variableDeclarator =
				SyntaxFactory.VariableDeclarator(name);
			if (equalsValueSyntax != null)
			{
				variableDeclarator = variableDeclarator.WithInitializer(
					SyntaxFactory.EqualsValueClause(equalsValueSyntax));
			}
			return
				SyntaxFactory.FieldDeclaration(
					SyntaxFactory.VariableDeclaration(type)
					.WithVariables(
						SyntaxFactory.SingletonSeparatedList(variableDeclarator)));
		}

		/// <summary>
		/// Creates a LocalDeclarationStatementSyntax with 1 variable.
		/// </summary>
		/// <param name="type"></param>
		/// <param name="name"></param>
		/// <param name="equalsValueSyntax"></param>
		/// <returns></returns>
		internal static LocalDeclarationStatementSyntax CreateSingleVariableLocal(
			TypeSyntax type, string name, ExpressionSyntax equalsValueSyntax = null)
		{
			VariableDeclaratorSyntax variableDeclarator =
				SyntaxFactory.VariableDeclarator(name);
			if (equalsValueSyntax != null)
			{
				variableDeclarator = variableDeclarator.WithInitializer(
					SyntaxFactory.EqualsValueClause(equalsValueSyntax));
			}
			return
				SyntaxFactory.LocalDeclarationStatement(
					SyntaxFactory.VariableDeclaration(type)
					.WithVariables(
						SyntaxFactory.SingletonSeparatedList(variableDeclarator)));
		}

		/// <summary>
		/// Creates a SwitchSectionSyntax.
		/// </summary>
		/// <param name="expression"></param>
		/// <param name="statements"></param>
		/// <returns></returns>
		internal static SwitchSectionSyntax CreateSwitchSection(
			ExpressionSyntax expression, params StatementSyntax[] statements)
		{
			SwitchSectionSyntax section =
				SyntaxFactory.SwitchSection()
				.WithLabels(
					SyntaxFactory.List(
						new SwitchLabelSyntax[]
						{
							SyntaxFactory.CaseSwitchLabel(expression)
						}));
			if (statements != null && statements.Length != 0)
			{
				section = section.WithStatements(SyntaxFactory.List(statements));
			}
			return section;
		}

		/// <summary>
		/// Creates a member access expression with a 'this' or 'base' identifier name.
		/// </summary>
		/// <param name="memberName"></param>
		/// <param name="isThis"></param>
		/// <returns></returns>
		internal static MemberAccessExpressionSyntax CreateThisOrBaseMemberAccess(string memberName, bool isThis)
		{
			SyntaxKind memberAccessKind = SyntaxKind.SimpleMemberAccessExpression;
			ExpressionSyntax expression;
			if (isThis)
			{
				expression = SyntaxFactory.ThisExpression();
			}
			else
			{
				expression = SyntaxFactory.BaseExpression();
			}
			return
				SyntaxFactory.MemberAccessExpression(
					memberAccessKind,
					expression,
					SyntaxFactory.IdentifierName(memberName));
		}

		/// <summary>
		/// Invokes a method using a base or this expression.
		/// </summary>
		/// <param name="methodName"></param>
		/// <param name="isThis"></param>
		/// <param name="arguments"></param>
		/// <returns></returns>
		internal static ExpressionStatementSyntax CreateThisOrBaseMethodInvocation(
			string methodName,
			bool isThis,
			ArgumentListSyntax arguments = null)
		{
			MemberAccessExpressionSyntax memberAccess =
				CreateThisOrBaseMemberAccess(methodName, isThis);
			return
				SyntaxFactory.ExpressionStatement(
					SyntaxFactory.InvocationExpression(
						memberAccess,
						arguments ?? SyntaxFactory.ArgumentList()));
		}

		/// <summary>
		/// Returns a GenericName for a WeakEventHandler.
		/// </summary>
		/// <param name="instanceType"></param>
		/// <param name="eventSourceType"></param>
		/// <param name="eventArgsType"></param>
		/// <returns></returns>
		internal static QualifiedNameSyntax CreateWeakEventHandler(
			TypeSyntax instanceType, TypeSyntax eventSourceType, TypeSyntax eventArgsType)
		{
			return
				SyntaxFactory.QualifiedName(
					SyntaxFactory.IdentifierName("Infragistics"),
					SyntaxFactory.GenericName(SyntaxFactory.Identifier("WeakEventHandler"))
						.WithTypeArgumentList(
							SyntaxFactory.TypeArgumentList(
								SyntaxFactory.SeparatedList<TypeSyntax>(new TypeSyntax[]
								{
									instanceType,
									eventSourceType,
									eventArgsType
								}))));
		}

		/// <summary>
		/// Returns a GenericName for a WeakPropertyChangedHandler.
		/// </summary>
		/// <param name="ownerType"></param>
		/// <returns></returns>
		internal static QualifiedNameSyntax CreateWeakPropertyChangedHandler(TypeSyntax ownerType)
		{
			return
				SyntaxFactory.QualifiedName(
					SyntaxFactory.IdentifierName("Infragistics"),
					SyntaxFactory.GenericName(SyntaxFactory.Identifier("WeakPropertyChangedHandler"))
						.WithTypeArgumentList(
							SyntaxFactory.TypeArgumentList(
								SyntaxFactory.SingletonSeparatedList(ownerType))));
		}

		/// <summary>
		/// Creates a weak reference property.
		/// </summary>
		/// <param name="propertyName"></param>
		/// <param name="weakRefFieldName"></param>
		/// <param name="modifiers"></param>
		/// <returns></returns>
		internal static PropertyDeclarationSyntax CreateWeakReferenceProperty(
			string propertyName, string weakRefFieldName, SyntaxTokenList modifiers)
		{
			return
				SyntaxFactory.PropertyDeclaration(GeneratorUtilities.Object, propertyName)
					.WithModifiers(modifiers)
					.WithAccessorList(
						CreatePropertyAccessors(
							SyntaxFactory.Block(
								SyntaxFactory.ReturnStatement(
									SyntaxFactory.ConditionalExpression(
										EqualsNull(false, SyntaxFactory.IdentifierName(weakRefFieldName)),
										SyntaxFactory.MemberAccessExpression(
											SyntaxKind.SimpleMemberAccessExpression,
											SyntaxFactory.IdentifierName(weakRefFieldName),
											SyntaxFactory.IdentifierName("Target")),
										Null))),
							SyntaxFactory.Block(
								SyntaxFactory.ExpressionStatement(
									SyntaxFactory.AssignmentExpression(
										SyntaxKind.SimpleAssignmentExpression,
										SyntaxFactory.IdentifierName(weakRefFieldName),
										SyntaxFactory.ConditionalExpression(
											EqualsNull(true, SyntaxFactory.IdentifierName("value")),
											Null,
											SyntaxFactory.ObjectCreationExpression(GeneratorUtilities.WeakReference)
												.WithArgumentList(
													ToArgumentList(SyntaxFactory.IdentifierName("value"))))))
							)));
		}

		/// <summary>
		/// Returns a QualifiedNameSyntax for System.WeakReference&lt;T>.
		/// </summary>
		/// <param name="t"></param>
		/// <returns></returns>
		internal static QualifiedNameSyntax CreateWeakReferenceTType(TypeSyntax t)
		{
			return
				SyntaxFactory.QualifiedName(
					SyntaxFactory.IdentifierName("System"),
					SyntaxFactory.GenericName(SyntaxFactory.Identifier("WeakReference"))
						.WithTypeArgumentList(
							SyntaxFactory.TypeArgumentList(
								SyntaxFactory.SingletonSeparatedList(t))));
		}

		/// <summary>
		/// Creates an equality (or not) condition.
		/// </summary>
		/// <param name="areEquals"></param>
		/// <param name="expression1"></param>
		/// <param name="expression2"></param>
		/// <returns></returns>
		internal static ExpressionSyntax Equals(
			bool areEquals, ExpressionSyntax expression1, ExpressionSyntax expression2,
			SpecialType variableType)
		{
			// Float and double are compared with Equals rather than ==, so NaN equals NaN in
			// generated code.
			if (variableType == SpecialType.System_Single || variableType == SpecialType.System_Double)
			{
				ExpressionSyntax expression3 =
					SyntaxFactory.InvocationExpression(
						SyntaxFactory.MemberAccessExpression(SyntaxKind.SimpleMemberAccessExpression, expression1, SyntaxFactory.IdentifierName("Equals")))
					.WithArgumentList(ToArgumentList(expression2));
				if (!areEquals)
				{
					expression3 = SyntaxFactory.PrefixUnaryExpression(SyntaxKind.LogicalNotExpression, expression3);
				}
				return expression3;
			}
			else
			{
				return
					SyntaxFactory.BinaryExpression(
						areEquals ? SyntaxKind.EqualsExpression : SyntaxKind.NotEqualsExpression, expression1, expression2);
			}
		}

		/// <summary>
		/// Returns a ExpressionSyntax whether an expression does or doesn't equal null.
		/// </summary>
		/// <param name="areEquals"></param>
		/// <param name="expression"></param>
		/// <returns></returns>
		internal static BinaryExpressionSyntax EqualsNull(bool areEquals, ExpressionSyntax expression)
		{
			return
				SyntaxFactory.BinaryExpression(
					(!areEquals) ? SyntaxKind.NotEqualsExpression : SyntaxKind.EqualsExpression, expression, Null);
		}

		/// <summary>
		/// Fixes up '#if' trivia.
		/// </summary>
		/// <param name="newTriviaList"></param>
		/// <returns></returns>
		internal static SyntaxTriviaList FixupIfs(SyntaxTriviaList newTriviaList)
		{
			// Both passes run before the directive scan so that empty #else/#elif branches and
			// stray leading #endif trivia are not counted as unbalanced; otherwise an orphan
			// #endif at the start would force a synthetic leading #if.
			newTriviaList = RemoveEmptyElse(newTriviaList);
			newTriviaList = RemoveEmptyLeadingEndIfs(newTriviaList);
			int unbalancedStartRegions = 0;
            SyntaxTriviaList oldTriviaList = newTriviaList;
			bool needsLeadingIf = false;
			for (int i = 0; i < newTriviaList.Count; ++i)
			{
				switch (newTriviaList[i].Kind())
				{
					case SyntaxKind.IfDirectiveTrivia:
						++unbalancedStartRegions;
						break;
					case SyntaxKind.ElifDirectiveTrivia:
					case SyntaxKind.ElseDirectiveTrivia:
					    // An #else or #elif inside an open #if belongs to that #if and needs
					    // nothing; only one with no open #if before it makes the list unbalanced.
					    if (unbalancedStartRegions != 0)
					    {
					        continue;
					    }
					    needsLeadingIf = true;
						break;
					case SyntaxKind.EndIfDirectiveTrivia:
						// An #endif with no open #if means the list starts inside a conditional
						// block, so an opening #if is prepended; the #endif itself is not counted
						// against the depth.
						if (unbalancedStartRegions == 0)
						{
							needsLeadingIf = true;
						}
						else
						{
							--unbalancedStartRegions;
						}
						break;
				}
			}
			if (needsLeadingIf)
			{
				newTriviaList = newTriviaList.Insert(0, SyntaxFactory.CarriageReturnLineFeed);
				// The prepended #if is emitted with isActive true, so the enclosed trivia stays
				// active text rather than being treated as disabled.
				newTriviaList = newTriviaList.Insert(0, SyntaxFactory.Trivia(SyntaxFactory.IfDirectiveTrivia(SyntaxFactory.IdentifierName("TRUE"), true, false, false)));
			}
			// Each #if still open at the end of the scan is closed with its own #endif, so two
			// unclosed #if directives get two #endif lines appended in order.
			for (int i = 0; i < unbalancedStartRegions; ++i)
			{
				newTriviaList = newTriviaList.Add(SyntaxFactory.Trivia(SyntaxFactory.EndIfDirectiveTrivia(true)));
				newTriviaList = newTriviaList.Add(SyntaxFactory.CarriageReturnLineFeed);
			}
			// The inserted or appended directives can change how the list balances, so the method
			// runs again on the result and stops once a pass leaves the list unchanged.
			if (newTriviaList != oldTriviaList)
			{
				newTriviaList = FixupIfs(newTriviaList);
			}
			// Empty #if...#endif pairs can appear after balancing, so they are stripped as the
			// final step.
			return RemoveEmptyIfDefs(newTriviaList);
		}

		/// <summary>
		/// Returns the attribute lists for the specified node.
		/// </summary>
		/// <param name="node"></param>
		/// <returns></returns>
		internal static SyntaxList<AttributeListSyntax> GetAttributes(SyntaxNode node)
		{
			switch (node.Kind())
			{
				case SyntaxKind.ClassDeclaration:
					return ((ClassDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.StructDeclaration:
					return ((StructDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.InterfaceDeclaration:
					return ((InterfaceDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.EnumDeclaration:
					return ((EnumDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.ConstructorDeclaration:
					return ((ConstructorDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.FieldDeclaration:
					return ((FieldDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.EventFieldDeclaration:
					return ((EventFieldDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.PropertyDeclaration:
					return ((PropertyDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.MethodDeclaration:
					return ((MethodDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.EventDeclaration:
					return ((EventDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.ConversionOperatorDeclaration:
					return ((ConversionOperatorDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.EnumMemberDeclaration:
					return ((EnumMemberDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.OperatorDeclaration:
					return ((OperatorDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.IndexerDeclaration:
					return ((IndexerDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.DelegateDeclaration:
					return ((DelegateDeclarationSyntax)node).AttributeLists;
				case SyntaxKind.DestructorDeclaration:
					return ((DestructorDeclarationSyntax)node).AttributeLists;
				default:
					return new SyntaxList<AttributeListSyntax>();
			}
		}

		/// <summary>
		/// Given a typed constant, returns the nullable bool.
		/// </summary>
		/// <param name="constant"></param>
		/// <returns></returns>
		internal static bool? GetBool(TypedConstant constant)
		{
			if (constant.IsNull)
			{
				return null;
			}
			// Any non-bool value, including false, gives false; only a true value gives true.
			return object.Equals(constant.Value, true);
		}

		/// <summary>
		/// Gets the default expression for a style.
		/// </summary>
		/// <param name="isBold"></param>
		/// <param name="isItalic"></param>
		/// <param name="none"></param>
		/// <param name="bold"></param>
		/// <param name="italic"></param>
		/// <param name="boldAndItalic"></param>
		/// <returns></returns>
		internal static ExpressionSyntax GetDefaultStyle(
			bool isBold, bool isItalic,
			ExpressionSyntax none, ExpressionSyntax bold, ExpressionSyntax italic, ExpressionSyntax boldAndItalic)
		{
			if (isBold)
			{
				if (isItalic)
					return boldAndItalic;
				else
					return bold;
			}
			else
			{
				if (isItalic)
					return italic;
				else
					return none;
			}
		}

		/// <summary>
		/// Given a typed constant, returns the nullable double.
		/// </summary>
		/// <param name="constant"></param>
		/// <returns></returns>
		internal static double? GetDouble(TypedConstant constant)
		{
			if (constant.IsNull)
			{
				return null;
			}
			return Convert.ToDouble(constant.Value);
		}

		/// <summary>
		/// Returns the EventArgs class if a type is EventArgs or, optionally, extends EventArgs.
		/// </summary>
		/// <param name="symbol"></param>
		/// <returns></returns>
		internal static INamedTypeSymbol GetEventArgsClass(INamedTypeSymbol symbol, bool checkBaseTypes)
		{
			INamedTypeSymbol baseType = symbol;
			do
			{
				// Names are matched by text, so any type named EventArgs in a namespace named
				// System qualifies, including one whose System namespace is nested.
				if (baseType.Name == "EventArgs" && baseType.ContainingNamespace.Name == "System")
				{
					return baseType;
				}
				if (!checkBaseTypes)
				{
					break;
				}
				baseType = baseType.BaseType;
			}
			while (baseType != null);
			return null;
		}

        /// <summary>
        /// Returns the member's explicit interface implementation
        /// </summary>
        /// <param name="symbol"></param>
        /// <returns></returns>
        public static ImmutableArray<ISymbol> GetExplicitInterfaceImplementations(ISymbol symbol)
        {            
            switch(symbol.Kind)
            {
                case SymbolKind.Method:
                    return ((IMethodSymbol)symbol).ExplicitInterfaceImplementations.As<ISymbol>();

                case SymbolKind.Event:
                    return ((IEventSymbol)symbol).ExplicitInterfaceImplementations.As<ISymbol>();

                case SymbolKind.Property:                    
                    return ((IPropertySymbol)symbol).ExplicitInterfaceImplementations.As<ISymbol>();

                default:
                    return ImmutableArray<ISymbol>.Empty;
            }
        }

        /// <summary>
        /// Gets the identifier for a member declaration.
        /// </summary>
        /// <param name="member"></param>
        /// <returns></returns>
        internal static SyntaxToken GetIdentifier(MemberDeclarationSyntax member)
		{
			BaseTypeDeclarationSyntax baseTypeDecl = member as BaseTypeDeclarationSyntax;
			if (baseTypeDecl != null)
			{
				return baseTypeDecl.Identifier;
			}
			DelegateDeclarationSyntax delegateDecl = member as DelegateDeclarationSyntax;
			if (delegateDecl != null)
			{
				return delegateDecl.Identifier;
			}
			// A member that is neither a type nor a delegate gets a placeholder identifier token
			// rather than null.
			return SyntaxFactory.Token(SyntaxTriviaList.Empty, SyntaxKind.IdentifierName, "ZZZ", "YYY", SyntaxTriviaList.Empty);
		}

		/// <summary>
		/// Given a special type, gets a known Type for the corresponding type.
		/// Note: will not work for array types, pointer types, named types, etc.
		/// </summary>
		/// <param name="symbol"></param>
		/// <returns></returns>
		internal static Type GetKnownType(ITypeSymbol symbol)
		{
			return GetKnownType(symbol.SpecialType);
		}

		/// <summary>
		/// Gets the token lists for the access level of the specified symbol.
		/// </summary>
		/// <param name="symbol"></param>
		/// <returns></returns>
		internal static SyntaxTokenList GetModifierTokenLists(ISymbol symbol)
		{
			Accessibility acc = symbol.DeclaredAccessibility;
			if (acc == Accessibility.NotApplicable)
			{
				switch (symbol.Kind)
				{
					case SymbolKind.Method:
						{
							IMethodSymbol method = (IMethodSymbol)symbol;
							// Only a constructor with no declared accessibility is treated as
							// public; other NotApplicable symbols fall through to private.
							if (method.MethodKind == MethodKind.Constructor)
							{
								acc = Accessibility.Public;
							}
						}
						break;
				}
			}
			return GetModifierTokenLists(acc);
		}

		/// <summary>
		/// Gets the token lists for the specified access level.
		/// </summary>
		/// <param name="declaredAccessibility"></param>
		/// <returns></returns>
		internal static SyntaxTokenList GetModifierTokenLists(Accessibility declaredAccessibility)
		{
			switch (declaredAccessibility)
			{
				case Accessibility.Public:
					return PublicTokenList;
				case Accessibility.Protected:
					return ProtectedTokenList;
				case Accessibility.ProtectedOrInternal:
					return InternalProtectedTokenList;
				case Accessibility.NotApplicable:
				case Accessibility.Private:
					return PrivateTokenList;
				case Accessibility.Internal:
					return InternalTokenList;
				default:
					return SyntaxFactory.TokenList();
			}
		}

		/// <summary>
		/// Creates a type reference.
		/// </summary>
		/// <param name="typeName"></param>
		/// <param name="namespace"></param>
		/// <param name="typeArguments"></param>
		/// <returns></returns>
		internal static NameSyntax GetNamedType(string typeName, string @namespace = null, params TypeSyntax[] typeArguments)
		{
			SimpleNameSyntax name;
			if (typeArguments == null || typeArguments.Length == 0)
			{
				name = SyntaxFactory.IdentifierName(typeName);
			}
			else
			{
				name = SyntaxFactory.GenericName(typeName)
					.WithTypeArgumentList(SyntaxFactory.TypeArgumentList(SyntaxFactory.SeparatedList<TypeSyntax>(typeArguments)));
			}
			return GetNamedType(name, @namespace);
		}

		/// <summary>
		/// Creates a type reference.
		/// </summary>
		/// <param name="typeName"></param>
		/// <param name="namespace"></param>
		internal static NameSyntax GetNamedType(SimpleNameSyntax typeName, string @namespace = null)
		{
			// ParseName is called with consumeFullText true, so trailing text in the namespace
			// string is not silently ignored.
			NameSyntax namespaceSyntax = (@namespace != null ? SyntaxFactory.ParseName(@namespace, 0, true) : null);
			if (@namespace == null)
			{
				return typeName;
			}
			else
			{
				return SyntaxFactory.QualifiedName(namespaceSyntax, typeName);
			}
		}

		/// <summary>
		/// Given a type symbol, gets a named type symbol. If the symbol is an array, pointer, etc, '
		/// returns the type of underlying elements.
		/// </summary>
		/// <param name="symbol"></param>
		/// <returns></returns>
		internal static INamedTypeSymbol GetNamedTypeSymbol(ITypeSymbol symbol)
		{
			switch (symbol.TypeKind)
			{
				case TypeKind.Array:
				{
					IArrayTypeSymbol arrayType = (IArrayTypeSymbol)symbol;
					return GetNamedTypeSymbol(arrayType.ElementType);
				 }
				case TypeKind.Pointer:
				{
					IPointerTypeSymbol ptrType = (IPointerTypeSymbol)symbol;
					return GetNamedTypeSymbol(ptrType.PointedAtType);
				}
				case TypeKind.Enum:
				case TypeKind.Struct:
				case TypeKind.Interface:
				case TypeKind.Delegate:
				case TypeKind.Class:
				{
					INamedTypeSymbol type = symbol as INamedTypeSymbol;
					if (type != null)
						return type;
					break;
				}
			}
			return null;
		}

		/// <summary>
		/// Gets the namespace of the specified symbol.
		/// </summary>
		/// <param name="symbol"></param>
		/// <returns></returns>
		internal static string GetNamespace(ISymbol symbol)
		{
			StringBuilder sb = null;
			while (symbol.ContainingNamespace != null)
			{
				if (symbol.ContainingNamespace.IsGlobalNamespace)
					break;

				var name = symbol.ContainingNamespace.Name;
				if (sb == null)
				{
					sb = new StringBuilder(name);
				}
				else
				{
					// Namespaces are walked from the innermost outward, so each outer name is
					// prepended; for A.B.C the builder goes C, then B.C, then A.B.C.
					sb.Insert(0, '.');
					sb.Insert(0, name);
				}
				symbol = symbol.ContainingNamespace;
			}
			if (sb != null)
			{
				return sb.ToString();
			}

            // A symbol in the global namespace gives null rather than an empty string.
            return null;
		}

		/// <summary>
		/// If the specified member overrides a  virtual member then returns that member, otherwise returns null;
		/// </summary>
		/// <param name="symbol"></param>
		/// <returns></returns>
		internal static ISymbol GetOverridenMember(this ISymbol symbol)
		{
			switch (symbol.Kind)
			{
				case SymbolKind.Event:
					return ((IEventSymbol)symbol).OverriddenEvent;
				case SymbolKind.Method:
					return ((IMethodSymbol)symbol).OverriddenMethod;
				case SymbolKind.Property:
					return ((IPropertySymbol)symbol).OverriddenProperty;
			}
			return null;
		}

		/// <summary>
		/// Retreives the virtual member that originated the override chain.
		/// </summary>
		/// <param name="symbol"></param>
		/// <returns></returns>
		internal static ISymbol GetRootVirtualMember(this ISymbol symbol)
		{
			// The loop step reads GetOverridenMember(symbol), and symbol is reassigned in the
			// body, so each pass climbs one level; the loop ends when a member overrides nothing
			// and returns that last member, which is the input itself when it overrides nothing.
			for (ISymbol overridenSymbol = symbol; overridenSymbol != null; overridenSymbol = GetOverridenMember(symbol))
			{
				symbol = overridenSymbol;
			}
			return symbol;
		}

		/// <summary>
		/// Given a special type, gets a Type for the corresponding predefined type.
		/// Note: will not work for array types, pointer types, named types, etc.
		/// </summary>
		/// <param name="symbol"></param>
		/// <returns></returns>
		internal static Type GetPrimitiveType(ITypeSymbol symbol)
		{
			return GetPrimitiveType(symbol.SpecialType);
		}

		/// <summary>
		/// Given a special type, gets a Type for the corresponding predefined type.
		/// Note: will not work for array types, pointer types, named types, etc.
		/// </summary>
		/// <param name="specialType"></param>
		/// <returns></returns>
		internal static Type GetPrimitiveType(SpecialType specialType)
		{
			switch (specialType)
			{
				case SpecialType.System_Boolean:
					return typeof(bool);
				case SpecialType.System_Byte:
					return typeof(byte);
				case SpecialType.System_Char:
					return typeof(char);
				case SpecialType.System_Decimal:
					return typeof(decimal);
				case SpecialType.System_Double:
					return typeof(double);
				case SpecialType.System_Int16:
					return typeof(Int16);
				case SpecialType.System_Int32:
					return typeof(Int32);
				case SpecialType.System_Int64:
					return typeof(Int64);
				case SpecialType.System_SByte:
					return typeof(SByte);
				case SpecialType.System_Single:
					return typeof(Single);
				case SpecialType.System_UInt16:
					return typeof(UInt16);
				case SpecialType.System_UInt32:
					return typeof(UInt32);
				case SpecialType.System_UInt64:
					return typeof(UInt64);
				default:
					return null;
			}
		}

		/// <summary>
		/// Gets all of the assemblies referenced by an assembly, optionally recursively.
		/// </summary>
		/// <param name="assembly"></param>
		/// <param name="recursive"></param>
		/// <returns></returns>
		internal static HashSet<IAssemblySymbol> GetReferencedAssemblies(IAssemblySymbol assembly, bool includeAssembly, bool recursive)
		{
			HashSet<IAssemblySymbol> list = new HashSet<IAssemblySymbol>();
			AddReferencedAssemblies(list, assembly, includeAssembly, recursive);
			return list;
		}

		/// <summary>
		/// Adds all of the assemblies referenced by a specific assembly, optionally recursively.
		/// </summary>
		/// <param name="list"></param>
		/// <param name="assemblyToProcess"></param>
		/// <param name="recursive"></param>
		/// <param name="nestDepth"></param>
		private static void AddReferencedAssemblies(
			HashSet<IAssemblySymbol> list,
			IAssemblySymbol assemblyToProcess, 
			bool includeAssembly, bool recursive, 
			int nestDepth = 0)
		{
			// When includeAssembly is set, an assembly already in the set stops the walk; this
			// also ends reference cycles.
			if (includeAssembly && !list.Add(assemblyToProcess))
			{
				return;
			}
			// Without recursion only the direct references of the starting assembly (depth 0) are
			// added.
			if (recursive || nestDepth == 0)
			{
				foreach (var module in assemblyToProcess.Modules)
				{
					foreach (var refAsm in module.ReferencedAssemblySymbols)
					{
						AddReferencedAssemblies(list, refAsm, true, recursive, nestDepth + 1);
					}
				}
			}
		}

		/// <summary>
		/// Given a typed constant, returns the nullable string.
		/// </summary>
		/// <param name="constant"></param>
		/// <returns></returns>
		internal static string GetString(TypedConstant constant)
		{
			if (constant.IsNull)
			{
				return null;
			}
			return constant.Value.ToString();
		}

		/// <summary>
		/// If a type is nullable, gets the underlying type.
		/// </summary>
		/// <param name="type"></param>
		/// <returns></returns>
		internal static ITypeSymbol GetUnderlyingType(ITypeSymbol type)
		{
			// A constructed Nullable<T> differs from its original definition; the definition
			// itself yields null.
			if (type != type.OriginalDefinition &&
				type.OriginalDefinition.SpecialType == SpecialType.System_Nullable_T)
			{
				var namedType = type as INamedTypeSymbol;
				if (namedType != null)
				{
					return namedType.TypeArguments[0];
				}
			}
			return null;
		}

		/// <summary>
		/// Hooks or unhooks an inpc.PropertyChanged event.
		/// </summary>
		/// <param name="variableIdentifier"></param>
		/// <param name="eventCallbackIdentifier"></param>
		/// <returns></returns>
		internal static StatementSyntax[] GetHookInpcPropertyChangedStatements(
			ExpressionSyntax variableIdentifier, 
			ExpressionSyntax eventCallbackIdentifier, 
			string inpcVariableName = "inpc", 
			bool hook = true)
		{
			return new StatementSyntax[]
			{
				SyntaxFactory.LocalDeclarationStatement(
					SyntaxFactory.VariableDeclaration(GeneratorUtilities.Var,
						SyntaxFactory.SingletonSeparatedList(
							SyntaxFactory.VariableDeclarator(inpcVariableName)
								.WithInitializer(
									SyntaxFactory.EqualsValueClause(
										SyntaxFactory.BinaryExpression(
											SyntaxKind.AsExpression,
											variableIdentifier,
											GeneratorUtilities.INotifyPropertyChangedInterface)))))),
				SyntaxFactory.IfStatement(
					EqualsNull(false, SyntaxFactory.IdentifierName(inpcVariableName)),
					SyntaxFactory.ExpressionStatement(
						SyntaxFactory.AssignmentExpression(
							hook ? SyntaxKind.AddAssignmentExpression : SyntaxKind.SubtractAssignmentExpression,
							SyntaxFactory.MemberAccessExpression(
								SyntaxKind.SimpleMemberAccessExpression,
								SyntaxFactory.IdentifierName(inpcVariableName),
								SyntaxFactory.IdentifierName(GeneratorUtilities.PropertyChangedEventName)),
							eventCallbackIdentifier)))
			};
		}

		/// <summary>
		/// Invokes the TryGetValue method on a dictionary.
		/// </summary>
		/// <param name="dictionary"></param>
		/// <param name="key"></param>
		/// <param name="outValue"></param>
		/// <returns></returns>
		internal static InvocationExpressionSyntax InvokeDictionaryTryGetValue(
			ExpressionSyntax dictionary,
			ExpressionSyntax key,
			ExpressionSyntax outValue)
		{
			return
				GeneratorUtilities.CreateInvocationExpression(
					GeneratorUtilities.CreateSimpleMemberAccess(dictionary, "TryGetValue"),
					SyntaxFactory.Argument(key),
					SyntaxFactory.Argument(outValue)
						.WithRefOrOutKeyword(SyntaxFactory.Token(SyntaxKind.OutKeyword)));
		}

		/// <summary>
		/// Creates an 'is' expression (as in 'A is B').
		/// </summary>
		/// <param name="left"></param>
		/// <param name="right"></param>
		/// <returns></returns>
		internal static BinaryExpressionSyntax Is(this ExpressionSyntax left, ExpressionSyntax right)
		{
			return SyntaxFactory.BinaryExpression(SyntaxKind.IsExpression, left, right);
		}

		/// <summary>
		/// Determines whether a trivia list trivia is equivalent to another trivia list.
		/// </summary>
		/// <param name="trivia"></param>
		/// <param name="other"></param>
		/// <returns></returns>
		public static bool IsEquivalentTo(this SyntaxTriviaList trivia, SyntaxTriviaList other)
		{
			if (trivia.Count != other.Count)
			{
				return false;
			}
			for (int i = 0, c = trivia.Count; i < c; ++i)
			{
				if (!trivia[i].IsEquivalentTo(other[i]))
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Determines whether a class is EventArgs or extends EventArgs.
		/// </summary>
		/// <param name="symbol"></param>
		/// <returns></returns>
		internal static bool IsEventArgsClass(INamedTypeSymbol symbol)
		{
			return GetEventArgsClass(symbol, true) != null;
		}

		/// <summary>
		/// Determines whether a symbol is an override to object.Equals, object.GetHashCode, or object.ToString.
		/// </summary>
		/// <param name="symbol"></param>
		/// <returns></returns>
		internal static bool IsObjectOverride(ISymbol symbol)
		{
			ISymbol finalOverride = symbol.GetRootVirtualMember();
			return finalOverride != null &&
				finalOverride.ContainingNamespace != null &&
				finalOverride.ContainingNamespace.Name == "System" &&
				finalOverride.ContainingType != null &&
				finalOverride.ContainingType.Name == "Object";
		}

        /// <summary>
        /// Determines whether a symbol is an explicit interface implementation.
        /// </summary>
        /// <param name="symbol"></param>
        /// <returns></returns>
        public static bool IsExplicitInterfaceImplementation(ISymbol symbol)
        {            
            switch (symbol.Kind)
            {
                case SymbolKind.Event:
                    return ((IEventSymbol)symbol).ExplicitInterfaceImplementations.Any();

                case SymbolKind.Method:
                    return ((IMethodSymbol)symbol).MethodKind == MethodKind.ExplicitInterfaceImplementation;

                case SymbolKind.Property:
                    return ((IPropertySymbol)symbol).ExplicitInterfaceImplementations.Any();

                default:                  
                    return false;
            }            
        }

        /// <summary>
        /// Determines whether a method is a public method.
        /// </summary>
        /// <param name="method"></param>
        /// <returns></returns>
        internal static bool IsPublic(IMethodSymbol method)
		{
			// A constructor with NotApplicable accessibility is treated as public, matching
			// GetModifierTokenLists.
			return ((method.MethodKind == MethodKind.Constructor && method.DeclaredAccessibility == Accessibility.NotApplicable) ||
				(method.DeclaredAccessibility == Accessibility.Public));
		}

		/// <summary>
		/// Creates an expression that checks to see if a string is null or empty.
		/// </summary>
		/// <param name="stringExpression"></param>
		/// <returns></returns>
		internal static InvocationExpressionSyntax IsStringNullOrEmpty(ExpressionSyntax stringExpression)
		{
			return
				SyntaxFactory.InvocationExpression(
					SyntaxFactory.MemberAccessExpression(
						SyntaxKind.SimpleMemberAccessExpression, String, SyntaxFactory.IdentifierName("IsNullOrEmpty")))
					.WithArgumentList(
						ToArgumentList(stringExpression));
		}

		/// <summary>
		/// Removes unnecessary trivia from the syntax tree.
		/// </summary>
		/// <param name="newTriviaList"></param>
		/// <returns></returns>
		internal static SyntaxTriviaList RemoveUnnecessaryTrivia(SyntaxTriviaList newTriviaList)
		{
			var oldTriviaList = newTriviaList;
			int lastStart = -1;
			for (int i = newTriviaList.Count - 1; i >= 0; --i)
			{
				// Indexes are read from oldTriviaList because removals from newTriviaList happen
				// at or after i while scanning backward, so earlier indexes stay valid in both
				// lists.
				SyntaxKind kind = oldTriviaList[i].Kind();
				bool remove;
				switch (kind)
				{
					// Whitespace: remember where the run starts.
					case SyntaxKind.EndOfLineTrivia:
					case SyntaxKind.WhitespaceTrivia:
						// lastStart holds the highest index of the whitespace run directly after
						// the current trivia; it is recorded once per run because the scan goes
						// from the end toward the start.
						if (lastStart < 0)
						{
							lastStart = i;
						}
						continue;

					// Directives and disabled text.
					case SyntaxKind.DisabledTextTrivia:
					case SyntaxKind.IfDirectiveTrivia:
					case SyntaxKind.ElifDirectiveTrivia:
					case SyntaxKind.ElseDirectiveTrivia:
					case SyntaxKind.EndIfDirectiveTrivia:
					case SyntaxKind.RegionDirectiveTrivia:
					case SyntaxKind.EndRegionDirectiveTrivia:
						remove = true;
						break;

					// Remove if-not-active.
					default:
						DirectiveTriviaSyntax directiveTrivia = oldTriviaList[i].GetStructure() as DirectiveTriviaSyntax;
						remove = directiveTrivia != null && directiveTrivia.IsActive == false;
						break;
				}
				if (remove)
				{
					// Removing from lastStart down to i deletes the whitespace that followed a
					// removed directive, and doing it from the highest index keeps the lower
					// indexes valid.
					while (lastStart > i)
					{
						newTriviaList = newTriviaList.RemoveAt(lastStart--);
					}
					newTriviaList = newTriviaList.RemoveAt(i);
				}
				// Any trivia that is not whitespace ends the current run, whether it was removed
				// or kept.
				lastStart = -1;
			}
			// Trailing whitespace left at the start of the list is removed only while lastStart >
			// 0, so the whitespace trivia at index 0 is always kept.
			while(lastStart > 0)
			{
				newTriviaList = newTriviaList.RemoveAt(lastStart--);
			}
			return newTriviaList;
		}

		/// <summary>
		/// Removes empty 'else' statements from a trivia list.
		/// </summary>
		/// <param name="newTriviaList"></param>
		/// <returns></returns>
		internal static SyntaxTriviaList RemoveEmptyElse(SyntaxTriviaList newTriviaList)
		{
			int lastNonControl = -1;
			for (int i = 0; i < newTriviaList.Count; ++i)
			{
				SyntaxKind kind = newTriviaList[i].Kind();
				switch (kind)
				{
					// Null directives.
					case SyntaxKind.WhitespaceTrivia:
						break;

					// Potentially empty fields.
					case SyntaxKind.ElseDirectiveTrivia:
					case SyntaxKind.ElifDirectiveTrivia:
						// Only the first #else/#elif of an unbroken run is recorded, so a later
						// #endif cuts the whole run.
						if (lastNonControl < 0)
						{
							lastNonControl = i;
						}
						break;
					
					// Zapper.
					case SyntaxKind.EndIfDirectiveTrivia:
						if (lastNonControl >= 0)
						{
							// When the list is only the #else/#elif run followed by its #endif,
							// nothing remains worth keeping and an empty list is returned.
							if (lastNonControl == 0 && i == newTriviaList.Count - 1)
							{
								return SyntaxFactory.TriviaList();
							}
							else
							{
								// The entries before the run are joined with the entries from the
								// #endif on; Union also removes duplicate trivia from the joined
								// sequence.
								newTriviaList =
									SyntaxFactory.TriviaList(
										Enumerable.Take(newTriviaList, lastNonControl)
										.Union(
											Enumerable.Skip(newTriviaList, i)));
								// Only one empty branch is cut per pass, so the method recurses
								// until no #endif follows an empty #else/#elif run.
								return RemoveEmptyElse(newTriviaList); // Loop again in case there are more.
							}
						}
						break;

					// A different kind of trivia than the ones we are looking for.
					default:
						// Content between an #else/#elif and its #endif makes that branch
						// non-empty, so tracking is reset.
						lastNonControl = -1;
						break;
				}
			}
			return newTriviaList;
		}

		/// <summary>
		/// Removes empty #if(...) #endif segments.
		/// </summary>
		/// <param name="newTriviaList"></param>
		/// <returns></returns>
		internal static SyntaxTriviaList RemoveEmptyIfDefs(SyntaxTriviaList newTriviaList)
		{
			int lastStart = -1;
			SyntaxTriviaList oldTriviaList = newTriviaList;
			for (int i = 0; i < newTriviaList.Count; ++i)
			{
				SyntaxKind kind = newTriviaList[i].Kind();
				switch (kind)
				{
					// Whitespace.
					case SyntaxKind.EndOfLineTrivia:
					case SyntaxKind.WhitespaceTrivia:
						break;

					// Section start.
					case SyntaxKind.IfDirectiveTrivia:
						// Each #if resets the start, so only the innermost #if that is followed by
						// nothing but whitespace before its #endif is removed.
						lastStart = i;
						break;

					// Section end.
					case SyntaxKind.EndIfDirectiveTrivia:
						if (lastStart >= 0)
						{
							// Zappppp.
							for (int j = lastStart; j <= i; ++j)
							{
								// Every removal shifts the following entries down, so removing at
								// lastStart repeatedly deletes the range from lastStart to i; the
								// loop index is not moved back after the removal.
								newTriviaList = newTriviaList.RemoveAt(lastStart);
							}
						}
						lastStart = -1;
						break;

					// Non-whitespace.
					default:
						lastStart = -1;
						break;
				}
			}
			if (newTriviaList != oldTriviaList)
			{
				// Removing an inner pair can leave its outer pair empty, so the method recurses
				// until a pass changes nothing.
				return RemoveEmptyIfDefs(newTriviaList);
			}
			return oldTriviaList;
		}

		/// <summary>
		/// Removes empty #endif(...) at the beginning of the comment.
		/// </summary>
		/// <param name="newTriviaList"></param>
		/// <returns></returns>
		internal static SyntaxTriviaList RemoveEmptyLeadingEndIfs(SyntaxTriviaList newTriviaList)
		{
			for (int i = 0; i < newTriviaList.Count; ++i)
			{
				switch (newTriviaList[i].Kind())
				{
					// Whitespace.
					case SyntaxKind.WhitespaceTrivia:
						// Ignore.
						break;
					case SyntaxKind.EndIfDirectiveTrivia:
						// An #endif that is the last non-whitespace trivia leaves nothing to keep,
						// so the whole list is dropped.
						if (i == newTriviaList.Count - 1) // The size is *alone*
						{
							return SyntaxFactory.TriviaList();
						}
						// Everything up to and including the leading #endif is skipped, and the
						// remainder is checked again for another leading #endif.
						newTriviaList = SyntaxFactory.TriviaList(Enumerable.Skip(newTriviaList, i + 1).ToArray());
						return RemoveEmptyLeadingEndIfs(newTriviaList);
					default:
						// The first trivia that is neither whitespace nor #endif stops the
						// trimming; an end-of-line trivia also stops it.
						return newTriviaList;
				}
			}
			return newTriviaList;
		}

		/// <summary>
		/// If a type has a global alias qualifier, removes it.
		/// </summary>
		/// <param name="type"></param>
		/// <returns></returns>
		internal static TypeSyntax RemoveGlobalAliasQualifier(TypeSyntax type)
		{
			AliasQualifiedNameSyntax qualifiedName = type as AliasQualifiedNameSyntax;
			if (qualifiedName != null)
			{
				if (qualifiedName.Alias.Identifier.Text == "global")
				{
					type = qualifiedName.Name;
				}
			}
			return type;
		}

		/// <summary>
		/// Removes leading #region declarations.
		/// </summary>
		/// <param name="newTriviaList"></param>
		/// <returns></returns>
		internal static SyntaxTriviaList RemoveLeadingRegions(SyntaxTriviaList newTriviaList)
		{
			var oldTriviaList = newTriviaList;
			bool hasNonRegionContent = false;
			for (int i = 0; i < newTriviaList.Count; ++i)
			{
				SyntaxKind kind = newTriviaList[i].Kind();
				switch (kind)
				{
					case SyntaxKind.WhitespaceTrivia:
					case SyntaxKind.EndOfLineTrivia:
					case SyntaxKind.RegionDirectiveTrivia:
					case SyntaxKind.EndRegionDirectiveTrivia:
						// Skip whitespace (for now).
						break;
				
					// Anything else is significant content.
					default:
						hasNonRegionContent = true;
						break;
				}
				// Only the first #region or #endregion is handled in each pass; the loop breaks
				// after it, and the method recurses while the list keeps changing.
				if (kind == SyntaxKind.EndRegionDirectiveTrivia ||
					kind == SyntaxKind.RegionDirectiveTrivia)
				{
					// Remove the region before we check for non-whitespace.
					newTriviaList = newTriviaList.RemoveAt(i);

					// If the next trivia is a line break after the region,
					// remove it too.
					if (i < newTriviaList.Count &&
						newTriviaList[i].Kind() == SyntaxKind.EndOfLineTrivia)
					{
						newTriviaList = newTriviaList.RemoveAt(i);
					}

					// If only whitespace preceded the region, drop everything up to it.
					if (i > 0 && !hasNonRegionContent && newTriviaList.Count > 0)
					{
						if (i >= newTriviaList.Count)
						{
							newTriviaList = SyntaxTriviaList.Empty;
						}
						else
						{
							newTriviaList = SyntaxFactory.TriviaList(Enumerable.Skip(newTriviaList, i).ToArray());
						}
					}
					break;
				}
			}
			if (newTriviaList != oldTriviaList)
			{
				newTriviaList = RemoveLeadingRegions(newTriviaList);
			}
			return newTriviaList;
		}

		/// <summary>
		/// Returns an empty trivia list if a trivia list contains only whitespace trivia;
		/// otherwise returns the input trivia list.
		/// </summary>
		/// <param name="triviaList"></param>
		/// <returns></returns>
		internal static SyntaxTriviaList RemoveIfOnlyWhitespace(SyntaxTriviaList triviaList)
		{
			for (int i = 0; i < triviaList.Count; ++i)
			{
				SyntaxKind kind = triviaList[i].Kind();
				switch (kind)
				{
					case SyntaxKind.EndOfLineTrivia:
					case SyntaxKind.WhitespaceTrivia:
						continue;
					default:
						return triviaList;
				}
			}
			return SyntaxTriviaList.Empty;
		}

		/// <summary>
		/// Removes whitespace trivia from the syntax tree.
		/// </summary>
		/// <param name="newTriviaList"></param>
		/// <returns></returns>
		internal static SyntaxTriviaList RemoveWhitespaceTrivia(SyntaxTriviaList newTriviaList)
		{
			SyntaxTriviaList oldTriviaList = newTriviaList;
			int lastStart = -1;
			for (int i = newTriviaList.Count - 1; i >= 0; --i)
			{
				SyntaxKind kind = newTriviaList[i].Kind();
				switch (kind)
				{
					case SyntaxKind.WhitespaceTrivia:
					case SyntaxKind.EndOfLineTrivia:
						if (lastStart < 0)
						{
							lastStart = i;
						}
						break;

					default:
						// Whitespace directly after a non-whitespace trivia is removed while that
						// trivia is kept, from the highest index down so the indexes stay valid.
						while (lastStart > i)
						{
							newTriviaList = newTriviaList.RemoveAt(lastStart--);
						}
						lastStart = -1;
						break;
				}
			}
			// Unlike RemoveUnnecessaryTrivia, this loop also removes index 0, so a leading
			// whitespace run is dropped too.
			while (lastStart >= 0)
			{
				newTriviaList = newTriviaList.RemoveAt(lastStart--);
			}
			return newTriviaList;
		}

		/// <summary>
		/// Creates an attribute from an attribute type and a couple of parameters.
		/// </summary>
		/// <returns></returns>
		internal static AttributeSyntax ToAttribute(NameSyntax attributeTypeName, params ExpressionSyntax[] arguments)
		{
			AttributeSyntax attrib = SyntaxFactory.Attribute(attributeTypeName);
			// A null arguments array leaves the attribute without parentheses; an empty array
			// gives empty parentheses.
			if (arguments != null)
			{
				attrib = attrib.WithArgumentList(
					SyntaxFactory.AttributeArgumentList(
						SyntaxFactory.SeparatedList(
							arguments.Select(a => SyntaxFactory.AttributeArgument(a)))));
			}
			return attrib;
		}

		/// <summary>
		/// Creates an attribute list from an attribute type and a couple of parameters.
		/// </summary>
		/// <returns></returns>
		internal static AttributeListSyntax ToAttributeList(NameSyntax attributeTypeName, params ExpressionSyntax[] arguments)
		{
			return SyntaxFactory.AttributeList(
						SyntaxFactory.SingletonSeparatedList(
							GeneratorUtilities.ToAttribute(attributeTypeName, arguments)));
		}

		/// <summary>
		/// Converts an expression into an argument list syntax with just that expression.
		/// </summary>
		/// <param name="expression"></param>
		/// <returns></returns>
		internal static ArgumentListSyntax ToArgumentList(ExpressionSyntax expression)
		{
			return
				SyntaxFactory.ArgumentList(
					SyntaxFactory.SingletonSeparatedList(
						SyntaxFactory.Argument(expression)));
		}

		/// <summary>
		/// Converts an array of expressions into an argument list.
		/// </summary>
		/// <param name="expressions"></param>
		/// <returns></returns>
		internal static ArgumentListSyntax ToArgumentList(params ExpressionSyntax[] expressions)
		{
			if (expressions == null || expressions.Length == 0)
			{
				return SyntaxFactory.ArgumentList();
			}
			return
				SyntaxFactory.ArgumentList(
					SyntaxFactory.SeparatedList(
						expressions.Select(e => SyntaxFactory.Argument(e))));
		}

		/// <summary>
		/// Converts an list of type names into a base list.
		/// </summary>
		/// <param name="baseTypes"></param>
		/// <returns></returns>
		internal static BaseListSyntax ToBaseList(params TypeSyntax[] baseTypes)
		{
			return
				SyntaxFactory.BaseList(
					SyntaxFactory.SeparatedList(
						baseTypes.Select(n => SyntaxFactory.SimpleBaseType(n)).Cast<BaseTypeSyntax>()));
		}

		/// <summary>
		/// Converts the first character of a string to lower case.
		/// </summary>
		/// <param name="str"></param>
		/// <returns></returns>
		internal static string ToFirstCharLower(string str)
		{
			if (!string.IsNullOrEmpty(str))
			{
				char c = Char.ToLower(str[0]);
				if (c != str[0])
				{
					if (str.Length == 1)
					{
						str = new string(c, 1);
					}
					else
					{
						str = c + str.Substring(1);
					}
				}
			}
			return str;
		}

		/// <summary>
		/// Converts the first character of a string to upper case.
		/// </summary>
		/// <param name="str"></param>
		/// <returns></returns>
		internal static string ToFirstCharUpper(string str)
		{
			if (!string.IsNullOrEmpty(str))
			{
				char c = Char.ToUpper(str[0]);
				if (c != str[0])
				{
					if (str.Length == 1)
					{
						str = new string(c, 1);
					}
					else
					{
						str = c + str.Substring(1);
					}
				}
			}
			return str;
		}

		/// <summary>
		/// Creates a parameter syntax object.
		/// </summary>
		/// <param name="identifier"></param>
		/// <param name="type"></param>
		/// <returns></returns>
		internal static ParameterSyntax ToParameter(string identifier, TypeSyntax type)
		{
			return SyntaxFactory.Parameter(SyntaxFactory.Identifier(identifier)).WithType(type);
		}

		/// <summary>
		/// Creates a parameter list syntax.
		/// </summary>
		/// <param name="identifier"></param>
		/// <param name="type"></param>
		/// <returns></returns>
		internal static ParameterListSyntax ToParameterList(string identifier, TypeSyntax type)
		{
			return SyntaxFactory.ParameterList(SyntaxFactory.SingletonSeparatedList(ToParameter(identifier, type)));
		}

		/// <summary>
		/// Creates a parameter list syntax.
		/// </summary>
		/// <param name="parameters"></param>
		/// <returns></returns>
		internal static ParameterListSyntax ToParameterList(params ParameterSyntax[] parameters)
		{
			return SyntaxFactory.ParameterList(SyntaxFactory.SeparatedList(parameters));
		}

		/// <summary>
		/// Creates a parameter list syntax.
		/// </summary>
		/// <param name="identifiers"></param>
		/// <returns></returns>
		internal static ParameterListSyntax ToParameterList(params string[] identifiers)
		{
			return SyntaxFactory.ParameterList(SyntaxFactory.SeparatedList(identifiers.Select(i => SyntaxFactory.Parameter(SyntaxFactory.Identifier(i)))));
		}

		/// <summary>
		/// Converts an expression into a statement.
		/// </summary>
		/// <param name="expression"></param>
		/// <returns></returns>
		internal static StatementSyntax ToStatement(this InvocationExpressionSyntax expression)
		{
			return SyntaxFactory.ExpressionStatement(expression);
		}

		/// <summary>
		/// Converts a RefKind into a SyntaxToken.
		/// </summary>
		/// <param name="refKind"></param>
		/// <returns></returns>
		internal static SyntaxToken ToToken(RefKind refKind)
		{
			switch(refKind)
			{
				case RefKind.Ref:
					return SyntaxFactory.Token(SyntaxKind.RefKeyword);
				case RefKind.Out:
					return SyntaxFactory.Token(SyntaxKind.OutKeyword);
				default:
					// Any RefKind other than Ref or Out yields a default token, which adds no
					// keyword.
					return new SyntaxToken();
			}
		}

		/// <summary>
		/// Converts an array of strings into a type parameter list.
		/// </summary>
		/// <param name="typeParameters"></param>
		/// <returns></returns>
		internal static TypeParameterListSyntax ToTypeParameterList(params string[] typeParameters)
		{
			if (typeParameters == null || typeParameters.Length == 0)
			{
				return SyntaxFactory.TypeParameterList();
			}
			return SyntaxFactory.TypeParameterList(SyntaxFactory.SeparatedList(typeParameters.Select(p => SyntaxFactory.TypeParameter(p))));
		}

		/// <summary>
		/// Adds attribute lists to a node.
		/// </summary>
		/// <param name="node"></param>
		/// <param name="attributeLists"></param>
		/// <returns></returns>
		internal static SyntaxNode WithAttributeLists(SyntaxNode node, SyntaxList<AttributeListSyntax> attributeLists)
		{
			switch (node.Kind())
			{
				case SyntaxKind.ClassDeclaration:
					ClassDeclarationSyntax classDeclaration = (ClassDeclarationSyntax)node;
					return classDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.StructDeclaration:
					StructDeclarationSyntax structDeclaration = (StructDeclarationSyntax)node;
					return structDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.InterfaceDeclaration:
					InterfaceDeclarationSyntax interfaceDeclaration = (InterfaceDeclarationSyntax)node;
					return interfaceDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.EnumDeclaration:
					EnumDeclarationSyntax enumDeclaration = (EnumDeclarationSyntax)node;
					return enumDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.ConstructorDeclaration:
					ConstructorDeclarationSyntax constructorDeclaration = (ConstructorDeclarationSyntax)node;
					return constructorDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.FieldDeclaration:
					FieldDeclarationSyntax fieldDeclaration = (FieldDeclarationSyntax)node;
					return fieldDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.EventFieldDeclaration:
					EventFieldDeclarationSyntax eventFieldDeclaration = (EventFieldDeclarationSyntax)node;
					return eventFieldDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.PropertyDeclaration:
					PropertyDeclarationSyntax propertyDeclaration = (PropertyDeclarationSyntax)node;
					return propertyDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.MethodDeclaration:
					MethodDeclarationSyntax methodDeclaration = (MethodDeclarationSyntax)node;
					return methodDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.EventDeclaration:
					EventDeclarationSyntax eventDeclaration = (EventDeclarationSyntax)node;
					return eventDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.ConversionOperatorDeclaration:
					ConversionOperatorDeclarationSyntax conversionOperatorDeclaration =
						(ConversionOperatorDeclarationSyntax)node;
					return conversionOperatorDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.EnumMemberDeclaration:
					EnumMemberDeclarationSyntax enumMemberDeclaration = (EnumMemberDeclarationSyntax)node;
					return enumMemberDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.OperatorDeclaration:
					OperatorDeclarationSyntax operatorDeclaration = (OperatorDeclarationSyntax)node;
					return operatorDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.IndexerDeclaration:
					IndexerDeclarationSyntax indexerDeclaration =
						(IndexerDeclarationSyntax)node;
					return indexerDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.DelegateDeclaration:
					DelegateDeclarationSyntax delegateDeclaration =
						(DelegateDeclarationSyntax)node;
					return delegateDeclaration.WithAttributeLists(attributeLists);
				case SyntaxKind.DestructorDeclaration:
					DestructorDeclarationSyntax destructorDeclaration =
						(DestructorDeclarationSyntax)node;
					return destructorDeclaration.WithAttributeLists(attributeLists);
				default:
					return node;
			}
		}

		/// <summary>
		/// Adds a #if(...) ... #endif to the node.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="constant"></param>
		/// <param name="node"></param>
		/// <returns></returns>
		internal static T WithIfDef<T>(string constant, T node)
			where T : SyntaxNode
		{
			if (!string.IsNullOrEmpty(constant))
			{
				return WithIfDef(SyntaxFactory.IdentifierName(constant), node);
			}
			else
			{
				return node;
			}
		}

		/// <summary>
		/// Adds a #if(...) ... #endif to the node.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="constant"></param>
		/// <param name="node"></param>
		/// <returns></returns>
		internal static T WithIfDef<T>(ExpressionSyntax constant, T node)
			where T : SyntaxNode
		{
			if (constant != null)
			{
				node = node.InsertLeadingTrivia(GeneratorUtilities.CreateIfDirective(constant)).AddTrailingTrivia(CreateEndIfDirective());
			}
			return node;
		}
	}
}
