using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Threading;
using Infragistics.Translator;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Editing;
using Microsoft.CodeAnalysis.FindSymbols;
namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Generates the API source code
    /// </summary>
    public class ApiGenerator
    {
        /// <summary>
        /// The logger to use
        /// </summary>
        internal readonly ILoggerEx Logger;

        /// <summary>
        /// The cancellation token to respond to while performing the generation operation
        /// </summary>
        internal readonly CancellationToken CancellationToken;

        /// <summary>
        /// <see cref="RenamedSyntaxSymbolVisitor"/> for qualified types
        /// </summary>
        internal readonly RenamedSyntaxSymbolVisitor QualifiedRenameVisitor;

        /// <summary>
        /// <see cref="RenamedSyntaxSymbolVisitor"/> for unqualified type
        /// </summary>
        internal readonly RenamedSyntaxSymbolVisitor UnqualifiedRenameVisitor;

        /// <summary>
        /// The <see cref="SemanticModelCache"/>
        /// </summary>
        private readonly SemanticModelCache _semanticModelCache;

        /// <summary>
        /// The symbol for <see cref="System.ComponentModel.INotifyPropertyChanged"/>
        /// </summary>
        internal readonly INamedTypeSymbol INotifyPropertyChangedSymbol;

        /// <summary>
        /// The symbol for <see cref="System.Collections.ObjectModel.ObservableCollection&lt;T&gt;"/>
        /// </summary>
        internal readonly INamedTypeSymbol ObservableCollectionSymbol;

        /// <summary>
        /// The symbol for DependencyProperty
        /// </summary>
        internal readonly INamedTypeSymbol DependencyPropertySymbol;

        /// <summary>
        /// The <see cref="Compilation"/> being used.
        /// </summary>
        internal readonly Compilation Compilation;

        /// <summary>
        /// Indicates whether the internal version of IWidget should be created.
        /// </summary>
        internal readonly bool ShouldCreateIWidgetInternalImplementation;

        /// <summary>
        /// Indicates whether calls to IWidget that are explicit interface implementations should be into separate methods which aren't explicit.
        /// </summary>
        internal readonly bool ShouldSeparateIWidgetExternalImplementation;

        /// <summary>
        /// indicates whether description attributes should be generated into the class
        /// </summary>
        internal readonly bool ShouldGenerateDescriptionAttributes;

        /// <summary>
        /// Indicates whether the internal classes should be put into an internal assembly or not.
        /// </summary>
        internal readonly bool AreInternalClassesInSeparateAssembly;

        /// <summary>
        /// Indicates whether the portable compiler services namespace is used
        /// </summary>
        internal readonly bool UsePortableCompilerServicesNamespace;

        /// <summary>
        /// Indicates whether the default ctor (which is marked internal for external types) should have its comment included
        /// </summary>
        internal readonly bool IncludeDefaultCtorComment;

        /// <summary>
        /// Indicates whether members that use non-public types should be excluded
        /// </summary>
        internal readonly bool SkipPublicMembersWithNonPublicTypes;

        /// <summary>
        /// The <see cref="Workspace"/>
        /// </summary>
        internal readonly Workspace Workspace;

        /// <summary>
        /// The <see cref="SyntaxGenerator"/> for the language
        /// </summary>
        internal readonly SyntaxGenerator SyntaxGenerator;

        /// <summary>
        /// A lookup table of external types to information about the generated equivalent.
        /// </summary>
        /// <remarks>The key is the <see cref="ISymbol.OriginalDefinition"/> in order to handle the case where generic types don't match.</remarks>
        internal readonly Dictionary<INamedTypeSymbol, GeneratorTypeInfo> GeneratorTypes;

        /// <summary>
        /// A list of types that are to be skipped (for the purpused of conversion etc).
        /// </summary>
        internal readonly HashSet<INamedTypeSymbol> SuppressedTypes;

        /// <summary>
        /// A lookup table of properties to variations which have been split.
        /// </summary>
        internal readonly Dictionary<IPropertySymbol, ImmutableArray<SplitPropertyItem>> SplitProperties;

        /// <summary>
        /// A lookup table of symbols to their new names.
        /// </summary>
        internal readonly Dictionary<ISymbol, IdentifierNameSyntax> RenamedMembers;

        /// <summary>
        /// The comparer to use when creating ordered types from an unordered collection.
        /// </summary>
        internal readonly IComparer<MemberDeclarationItem> MemberItemComparer;

        /// <summary>
        /// The <see cref="GeneratorAttributeInfo"/>
        /// </summary>
        internal readonly GeneratorAttributeInfo AttributeInfo;

        /// <summary>
        /// The <see cref="CompilerServicesNamespace"/>
        /// </summary>
        internal readonly NameSyntax CompilerServicesNamespace;

        // Portable namespace base for the generator
        internal static readonly NameSyntax PortableCompilerServicesNamespace =
            SyntaxFactory.QualifiedName(
                SyntaxFactory.QualifiedName(
                    SyntaxFactory.IdentifierName("Infragistics"),
                    SyntaxFactory.IdentifierName("Portable")),
                SyntaxFactory.IdentifierName("Runtime"));

        // Non-Portable namespace base for the generator
        internal static readonly NameSyntax NonPortableCompilerServicesNamespace =
            SyntaxFactory.QualifiedName(
                SyntaxFactory.QualifiedName(
                    SyntaxFactory.IdentifierName("System"),
                    SyntaxFactory.IdentifierName("Runtime")),
                SyntaxFactory.IdentifierName("CompilerServices"));

        /// <summary>
        /// A lookup table of text in xml comments to the text which replaces it.
        /// </summary>
        internal readonly Dictionary<string, string> XmlCommentRenameTable;

        internal string AdapterNotifyCollectionNamespace = "Infragistics.Collections";

        internal QualifiedNameSyntax ObservableCollectionWrapper =
            (QualifiedNameSyntax)SyntaxFactory.ParseName(
                "Infragistics.Collections.ObservableCollectionWrapper<T>");

        internal readonly Microsoft.CodeAnalysis.CSharp.Syntax.QualifiedNameSyntax ObservableCollectionType =
            (QualifiedNameSyntax)SyntaxFactory.ParseName(
                "System.Collections.ObjectModel.ObservableCollection<T>");

        /// <summary>
        /// The attribute name for WidgetElementAttribute
        /// </summary>
        internal static readonly string WidgetElementAttribName = typeof(System.Runtime.CompilerServices.WidgetElementAttribute).Name;

        /// <summary>
        /// The default value generator
        /// </summary>
        internal readonly DefaultValueExpressionGenerator DefaultValueGenerator;

        /// <summary>
        /// CommentRewriter for use in other fragments
        /// </summary>
        internal readonly CSharpSyntaxRewriter CommentRewriter;

        /// <summary>
        /// The <see cref="FlattenedPropertyHelper"/>.
        /// </summary>
        internal readonly FlattenedPropertyHelper FlattenedPropertyHelper;

        /// <summary>
        /// The enum conversion
        /// </summary>
        internal readonly Tuple<TypeConversion, TypeConversion> EnumConversion;

        /// <summary>
        /// The struct conversion
        /// </summary>
        private readonly Tuple<TypeConversion, TypeConversion> structConversion;

        /// <summary>
        /// The reference conversion
        /// </summary>
        internal readonly Tuple<TypeConversion, TypeConversion> ReferenceConversion;

        private bool _isInitialized;
        private readonly Stack<IPropertySymbol> _splitPropertiesInProgress = new Stack<IPropertySymbol>();

        internal Tuple<IPropertySymbol, int> TempPreferredPropertyRenameIndex;

        #region Constants

        internal const string ObjectToStringMethodName = "ToString";

        internal const string ObjectEqualsMethodName = "Equals";

        #endregion

        #region ApiGenerator() (Constructor)
        // Impl note: Don't describe the constructor parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Creates a new ApiGenerator
        /// </summary>
        internal ApiGenerator(ApiGeneratorInfo generatorInfo)
        {
            if (generatorInfo == null)
                throw new ArgumentNullException("generatorInfo");

            XmlCommentRenameTable = new Dictionary<string, string>();

            // Map the platform names used in comments to the target platform name
            var platformName = this.PlatformName;
            // The base PlatformName is null, so platform names in comments are only rewritten by
            // derived generators.
            if (platformName != null)
            {
                XmlCommentRenameTable["WPF"] = platformName;
                XmlCommentRenameTable["Silverlight"] = platformName;
            }

            this.CancellationToken = generatorInfo.CancellationToken;
            this.Compilation = generatorInfo.Compilation;
            this.Logger = generatorInfo.Logger;
            
            this.ShouldSeparateIWidgetExternalImplementation = (generatorInfo.Options & ApiGeneratorOptions.SeparateIWidgetExternalImpl) != 0;
            this.ShouldCreateIWidgetInternalImplementation = (generatorInfo.Options & ApiGeneratorOptions.CreateIWidgetInternalImpl) != 0;
            this.ShouldGenerateDescriptionAttributes = (generatorInfo.Options & ApiGeneratorOptions.IncludeDescriptionAttributes) != 0;
            this.AreInternalClassesInSeparateAssembly = (generatorInfo.Options & ApiGeneratorOptions.InternalClassesInSeparateAssembly) != 0;
            this.UsePortableCompilerServicesNamespace = (generatorInfo.Options & ApiGeneratorOptions.UsePortableCompilerServicesNamespace) != 0;
            // This flag is the inverse of its option: the comment is included unless it is
            // explicitly excluded.
            this.IncludeDefaultCtorComment = (generatorInfo.Options & ApiGeneratorOptions.ExcludeDefaultCtorComment) == 0;
            this.SkipPublicMembersWithNonPublicTypes = (generatorInfo.Options & ApiGeneratorOptions.SkipPublicMembersWithNonPublicTypes) != 0;

            // Create our own Workspace just so that we have something we can render syntax to text with.
            this.Workspace = new AdhocWorkspace();
            this.SyntaxGenerator = SyntaxGenerator.GetGenerator(this.Workspace, LanguageNames.CSharp);
            QualifiedRenameVisitor = new RenamedSyntaxSymbolVisitor(this, true);
            UnqualifiedRenameVisitor = new RenamedSyntaxSymbolVisitor(this, false);
            this.GeneratorTypes = new Dictionary<INamedTypeSymbol, GeneratorTypeInfo>();
            this.SuppressedTypes = new HashSet<INamedTypeSymbol>();
            this.RenamedMembers = new Dictionary<ISymbol, IdentifierNameSyntax>();
            this.MemberItemComparer = new MemberDeclarationItemComparer(this.SyntaxGenerator);
            this.AttributeInfo = this.CreateAttributeInfo();
            this.CompilerServicesNamespace = this.CreateCompilerServicesNamespace();
            this.SplitProperties = new Dictionary<IPropertySymbol, ImmutableArray<SplitPropertyItem>>();

            // This can be null when the compilation cannot resolve the type, and the code that
            // uses it checks for null before using it.
            this.INotifyPropertyChangedSymbol = this.Compilation.GetTypeByMetadataName("System.ComponentModel.INotifyPropertyChanged");
            this.ObservableCollectionSymbol = this.Compilation.GetTypeByMetadataName("System.Collections.ObjectModel.ObservableCollection`1");

            this.DefaultValueGenerator = new DefaultValueExpressionGenerator(this, this.ShouldIncludeMember);

            this.CommentRewriter = new DocumentCommentRewriter(this);
            this.FlattenedPropertyHelper = new FlattenedPropertyHelper(this);

            // Usually there are more than one assembly defining DependencyPropertyType
            // Our compilation should reference one of them with higher priority resulting in a non-error symbol
            this.DependencyPropertySymbol = this.Compilation.GetTypeByMetadataName("Infragistics.Portable.Components.DependencyProperty")
                ?? this.Compilation.GetTypeByMetadataName("System.Windows.DependencyProperty")
                ?? this.Compilation.GetTypeByMetadataName("Windows.UI.Xaml.DependencyProperty");
            // A missing or ambiguous DependencyProperty type is only logged. The generator
            // continues, and the DependencyProperty filters then match nothing.
            if (this.DependencyPropertySymbol == null)
            {
                generatorInfo.Logger.LogMessage("No DependencyPropertyType found");
            }
            else if (this.DependencyPropertySymbol is IErrorTypeSymbol)
            {
                var error = (IErrorTypeSymbol)this.DependencyPropertySymbol;
                var sb = new StringBuilder();
                sb.AppendLine("Candidate Reason:" + error.CandidateReason);
                foreach (var symbol in error.CandidateSymbols)
                {
                    sb.AppendLine("\t" + symbol.ToDisplayString(SymbolDisplayFormat.FullyQualifiedFormat));
                }
                generatorInfo.Logger.LogMessage("Unable to locate DependencyPropertyType:" + sb.ToString());
            }
            else
            {
                generatorInfo.Logger.LogMessage("Found DependencyPropertyType:" + this.DependencyPropertySymbol.ToDisplayString(SymbolDisplayFormat.FullyQualifiedFormat) + "," + this.DependencyPropertySymbol.ContainingAssembly.ToDisplayString(SymbolDisplayFormat.FullyQualifiedFormat));
            }

            this.EnumConversion = new Tuple<TypeConversion, TypeConversion>(
                this.ConvertToUsingCast,
                this.ConvertFromUsingCast);

            this.structConversion = new Tuple<TypeConversion, TypeConversion>(
                this.ConvertToStructType,
                this.ConvertFromStructType);

            this.ReferenceConversion = new Tuple<TypeConversion, TypeConversion>(
                this.ConvertToReferenceType,
                this.ConvertFromReferenceType);

            _semanticModelCache = new SemanticModelCache(this.Compilation);
        }

        protected virtual string PlatformName
        {
            get { return null; }
        }
        #endregion // ApiGenerator() (Constructor)


        #region AddConversion

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).
        
        /// <summary>
        /// Registers a type change from internal to external while providing the conversion methods. Any property or field through the use of a type or collection of that type will automatically use this conversion.
        /// </summary>
        /// <param name="fullyQualifiedTypeName">The <see cref="Type.FullName"/> value of the internal type which the conversion code will convert from.</param>
        /// <param name="newTypeName">The external type which will be used.</param>
        /// <param name="newNamespace">The new namespace in which the external type resides.</param>
        /// <param name="fromInternalType">A <see cref="TypeConversion"/> delegate to execute when converting the internal type into the external type. If this delegate is <c>null</c> then a cast is used by default.</param>
        /// <param name="toInternalType">A <see cref="TypeConversion"/> delegate to execute when converting the internal type from the external type.  If this delegate is <c>null</c> then a cast is used by default.</param>
        /// <param name="isReferenceToValueTypeChange">Indicates whether this change is from a reference type to a value type. If it is then a <c>null</c> check is performed using the <see cref="GeneratorUtilities.Null"/> constant.</param>
        internal void AddConversion(
            string fullyQualifiedTypeName,
            string newTypeName,
            string newNamespace,
            TypeConversion fromInternalType,
            TypeConversion toInternalType,
            bool isReferenceToValueTypeChange = false)
        {
            if (isReferenceToValueTypeChange)
            {
                var newType = GeneratorUtilities.GetNamedType(newTypeName, newNamespace);
                var originalFromInternalType = fromInternalType;
                // The target is a value type and cannot hold null. A literal null source therefore
                // becomes default(T) instead of going through the wrapped conversion.
                fromInternalType = (s, p, i) =>
                    {
                        if (GeneratorUtilities.Null.IsEquivalentTo(p))
                            return SyntaxFactory.DefaultExpression(newType);

                        if (originalFromInternalType == null)
                            return SyntaxFactory.CastExpression(newType, p);

                        return originalFromInternalType(s, p, i);
                    };
            }

            var propertyType = this.Compilation.GetTypeByMetadataName(fullyQualifiedTypeName);
            // If the type cannot be resolved, the error is logged and nothing is registered. The
            // method does not throw.
            if (propertyType == null)
            {
                this.LogError(string.Format("Unable to register a type conversion for {0} since we are unable to obtain a symbol for the type. The containing assembly may not be referenced by the project being processed.",
                                      fullyQualifiedTypeName));
            }

            if (propertyType != null)
            {
                // A duplicate mapping is logged but still registered, and the registration
                // overwrites the earlier one.
                if (this.GeneratorTypes.ContainsKey(propertyType))
                    this.LogError("Multiple conversions are being mapped for the same type - " + fullyQualifiedTypeName);

                var referenceTypeInfo = new GeneratorTypeInfo(
                        propertyType.Name,
                        newTypeName,
                        newNamespace,
                        toInternalType,
                        fromInternalType);

                this.RegisterTypeInfo(propertyType, referenceTypeInfo);
            }


        }
        #endregion // AddConversion

        #region ConvertFromReferenceType
        private ExpressionSyntax ConvertFromReferenceType(ITypeSymbol internalType, ExpressionSyntax expression, INamedTypeSymbol invokingType)
        {
            return
                SyntaxFactory.CastExpression(
                    this.QualifiedRenameVisitor.Visit(internalType),
                    this.InvokeWidgetUtilitiesMethod(this.WidgetUtilitiesConvertFromMethodName).WithArgumentList(expression.ToArgumentList()));
        }
        #endregion // ConvertFromReferenceType

        #region ConvertFromStructType
        private ExpressionSyntax ConvertFromStructType(ITypeSymbol internalType, ExpressionSyntax expression, INamedTypeSymbol invokingType)
        {
            return SyntaxFactory.ObjectCreationExpression(this.QualifiedRenameVisitor.Visit(internalType))
                .WithArgumentList(expression.ToArgumentList());
        }
        #endregion // ConvertFromStructType

        #region ConvertFromType

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Converts the specified internal external object to a generated class
        /// </summary>
        /// <param name="internalType">The type of the internal class</param>
        /// <param name="expression">The expression</param>
        /// <param name="invokingType">The <see cref="INamedTypeSymbol"/> for the type where the converstion is being invoked</param>
        /// <param name="relatedSymbol">A symbol related to the expression being converted</param>
        /// <returns>An expression</returns>
        internal ExpressionSyntax ConvertFromType(ITypeSymbol internalType, ExpressionSyntax expression, INamedTypeSymbol invokingType, ISymbol relatedSymbol)
        {
            return this.ConvertFromTypeOverride(internalType, expression, 0, invokingType, relatedSymbol) ?? expression;
        }

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Converts a call from an internal external object to a generated class
        /// </summary>
        /// <param name="internalType">The type of the internal class</param>
        /// <param name="expression">The expression</param>
        /// <param name="castDepth">The cast depth of the conversion.</param>
        /// <param name="invokingType">The <see cref="INamedTypeSymbol"/> for the type where the converstion is being invoked</param>
        /// <param name="relatedSymbol">A symbol related to the expression being converted</param>
        /// <returns>An expression</returns>
        protected virtual ExpressionSyntax ConvertFromTypeOverride(ITypeSymbol internalType, ExpressionSyntax expression, Int32 castDepth, INamedTypeSymbol invokingType, ISymbol relatedSymbol)
        {
            GeneratorTypeInfo typeInfo = this.GetTypeInfo(internalType);
            if (typeInfo != null)
            {
                return typeInfo.ConvertFromInternal(internalType, expression, invokingType);
            }

            if (this.TryDefaultConvert(
                    internalType,
                    ref expression,
                    false,
                    castDepth,
                    invokingType))
            {
                return expression;
            }

            return null;
        }
        #endregion // ConvertFromType

        #region ConvertFromUsingCast
        private ExpressionSyntax ConvertFromUsingCast(ITypeSymbol internalType, ExpressionSyntax expression, INamedTypeSymbol invokingType)
        {
            return SyntaxFactory.CastExpression(this.QualifiedRenameVisitor.Visit(internalType), expression);
        }
        #endregion // ConvertFromUsingCast

        #region ConvertToReferenceType
        private ExpressionSyntax ConvertToReferenceType(ITypeSymbol internalType, ExpressionSyntax expression, INamedTypeSymbol invokingType)
        {
            return
                SyntaxFactory.CastExpression(
                    SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(internalType),
                    this.InvokeWidgetUtilitiesMethod(this.WidgetUtilitiesConvertToMethodName).WithArgumentList(expression.ToArgumentList()));
        }
        #endregion // ConvertToReferenceType

        #region ConvertToStructType
        private ExpressionSyntax ConvertToStructType(ITypeSymbol internalType, ExpressionSyntax expression, INamedTypeSymbol invokingType)
        {
            return SyntaxFactory.MemberAccessExpression(
                SyntaxKind.SimpleMemberAccessExpression,
                expression,
                SyntaxFactory.IdentifierName(TypeBuilder.GetImplementationMember(
                    internalType, invokingType)));
        }
        #endregion // ConvertToStructType

        #region ConvertToType

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Converts the specified external object to an internal type
        /// </summary>
        /// <param name="internalType">The type of the internal class</param>
        /// <param name="expression">The expression</param>
        /// <param name="invokingType">The <see cref="INamedTypeSymbol"/> for the type where the converstion is being invoked</param>
        /// <param name="relatedSymbol">A symbol related to the expression being converted</param>
        /// <returns>An expression</returns>
        internal ExpressionSyntax ConvertToType(ITypeSymbol internalType, ExpressionSyntax expression, INamedTypeSymbol invokingType, ISymbol relatedSymbol)
        {
            return this.ConvertToTypeOverride(internalType, expression, 0, invokingType, relatedSymbol) ?? expression;
        }

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Converts a call from an external object to an internal type
        /// </summary>
        /// <param name="internalType">The type of the internal class</param>
        /// <param name="expression">The expression</param>
        /// <param name="castDepth">The cast depth of the conversion.</param>
        /// <param name="invokingType">The <see cref="INamedTypeSymbol"/> for the type where the converstion is being invoked</param>
        /// <param name="relatedSymbol">A symbol related to the expression being converted</param>
        /// <returns>An expression</returns>
        protected virtual ExpressionSyntax ConvertToTypeOverride(ITypeSymbol internalType, ExpressionSyntax expression, Int32 castDepth, INamedTypeSymbol invokingType, ISymbol relatedSymbol)
        {
            GeneratorTypeInfo typeInfo = this.GetTypeInfo(internalType);
            if (typeInfo != null)
            {
                return typeInfo.ConvertToInternal(internalType, expression, invokingType);
            }

            if (this.TryDefaultConvert(
                    internalType,
                    ref expression,
                    true,
                    castDepth,
                    invokingType))
            {
                return expression;
            }

            return null;
        }
        #endregion // ConvertToType

        #region ConvertToUsingCast
        private ExpressionSyntax ConvertToUsingCast(ITypeSymbol internalType, ExpressionSyntax expression, INamedTypeSymbol invokingType)
        {
            return SyntaxFactory.CastExpression(SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(internalType), expression);
        }
        #endregion // ConvertToUsingCast

        #region CreateAttributeInfo

        internal virtual GeneratorAttributeInfo CreateAttributeInfo()
        {
            return new GeneratorAttributeInfo(null, null);
        }
        #endregion // CreateAttributeInfo

        #region CreateCompilerServicesNamespace

        /// <summary>
        /// Create the <see cref="CompilerServicesNamespace"/>
        /// </summary>
        /// <returns>The compiler services namespace.</returns>
        protected virtual NameSyntax CreateCompilerServicesNamespace()
        {
            return
                this.UsePortableCompilerServicesNamespace ?
                    PortableCompilerServicesNamespace :
                    NonPortableCompilerServicesNamespace;
        }
        #endregion // CreateCompilerServicesNamespace

        protected internal static ISymbol GetActualMemberSymbol(ISymbol symbol)
        {
            if (symbol.IsStatic)
                return symbol;

            // For an explicit interface implementation, the first implemented interface member
            // stands for the symbol.
            if (GeneratorUtilities.IsExplicitInterfaceImplementation(symbol))
            {
                return GeneratorUtilities.GetExplicitInterfaceImplementations(symbol).First();
            }

            return symbol;
        }

        #region CreateLiteral

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Creates a syntax representing the literal given.
        /// </summary>
        /// <param name="value">The value to be wrapped in a syntax node.</param>
        /// <returns>The literal syntax node.</returns>
        internal ExpressionSyntax CreateLiteral(
            String value)
        {
            return (ExpressionSyntax)this.SyntaxGenerator.LiteralExpression(value);
        }

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Creates a syntax representing the literal given.
        /// </summary>
        /// <param name="value">The value to be wrapped in a syntax node.</param>
        /// <returns>The literal syntax node.</returns>
        internal ExpressionSyntax CreateLiteral(Double? value)
        {
            // A null value becomes the null literal rather than a numeric literal.
            if (value == null)
                return GeneratorUtilities.Null;

            return (ExpressionSyntax)this.SyntaxGenerator.LiteralExpression(value);
        }
        #endregion // CreateLiteral

        #region CreateSplitItemsFromWidgetFont

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Create a list of split properties from a property which implments <c>IWidgetFont</c>.
        /// </summary>
        /// <param name="parentProperty">The <see cref="IPropertySymbol"/> for the source font property.</param>
        /// <param name="prefix">The prefix for the split property names.</param>
        /// <param name="commentDescription">The description to be created for the property.</param>
        /// <param name="defaultFontFamily">The default font family</param>
        /// <param name="defaultFontSize">The default font size</param>
        /// <param name="defaultFontStyle">The default font style</param>
        /// <param name="definitions">The items to create</param>
        /// <returns>The items created.</returns>
        internal ImmutableArray<SplitPropertyItem> CreateSplitItemsFromWidgetFont(
            IPropertySymbol parentProperty,
            string prefix,
            string commentDescription,
            ExpressionSyntax defaultFontFamily,
            ExpressionSyntax defaultFontSize,
            ExpressionSyntax defaultFontStyle,
            ImmutableArray<SplitPropertyItemDefinition> definitions)
        {
            // Names are prefixed with the current flattening prefix, so split items nested inside
            // flattened properties get unique names.
            prefix = this.FlattenedPropertyHelper.GetCurrentPropertyPrefix() + prefix;

            // SplitItems are assumed to have a setter.
            if (!this.NeedsPropertySetter(parentProperty, null))
                this.LogWarning(parentProperty, "The default comment isn't set up for readonly split properties.");

            // This placeholder property exists only to receive the parent property's doc comment,
            // so its see-also references can be harvested. Its type and name are never emitted.
            var originalMember = SyntaxFactory.PropertyDeclaration(
                                    GeneratorUtilities.Object,
                                    "Foo");

            var updated = this.WithDocumentCommentAndAttributes(
                parentProperty,
                originalMember);

            var seeAlsos = ImmutableArray<CrefSyntax>.Empty;

            if (updated.HasStructuredTrivia)
                seeAlsos = seeAlsos.AddRange(DocumentCommentSeeAlsoVisitor.GetSeeAlsos(updated));

            ImmutableArray<SplitPropertyItem> result = ImmutableArray<SplitPropertyItem>.Empty;
            for (int propertyCounter = 0; propertyCounter < definitions.Length; propertyCounter++)
            {
                var definition = definitions[propertyCounter];
                DocumentationCommentTriviaSyntax documentComment = null;
                // A comment is built only when both the description and the item's template are
                // non-empty. Otherwise the item is created without a doc comment.
                if (!string.IsNullOrEmpty(commentDescription) && !string.IsNullOrEmpty(definition.PropertyCommentTemplate))
                {
                    documentComment = DocumentCommentUtilities.CreateSingleLineComment(
                        DocumentCommentUtilities.CreateLiteral(string.Format(definition.PropertyCommentTemplate, commentDescription)));

                    // Each split item's comment cross-references all of its sibling items,
                    // skipping itself.
                    foreach (var otherDefinition in definitions)
                    {
                        if (otherDefinition != definition)
                        {
                            documentComment = DocumentCommentUtilities.AddSeeAlso(documentComment,
                                SyntaxFactory.NameMemberCref(SyntaxFactory.IdentifierName(otherDefinition.GetPropertyName(prefix))));
                        }
                    }

                    foreach (var seeAlso in seeAlsos)
                        documentComment = DocumentCommentUtilities.AddSeeAlso(documentComment, seeAlso);
                }

                result = result.Add(new FontSplitPropertyItem(
                    defaultFontFamily,
                    defaultFontSize,
                    defaultFontStyle,
                    definition.GetPropertyName(prefix),
                    documentComment,
                    definition,
                    parentProperty));
            }

            return result;
        }
        #endregion // CreateSplitItemsFromWidgetFont

        #region CreateTypeBuilder
        internal virtual TypeBuilderBase CreateTypeBuilder()
        {
            return new TypeBuilder(this);
        }
        #endregion // CreateTypeBuilder

        #region GetCollectionType
        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets any applicable collection type that <paramref name="symbol"/> derives from (i.e. <see cref="ObservableCollection&lt;T&gt;"/> etc.) or <c>null</c> if one doesn't exist.
        /// </summary>
        /// <param name="symbol">The <see cref="INamedTypeSymbol"/> to check.</param>
        /// <returns>The base type that is a collection or <c>null</c> if one doesn't exist.</returns>
        internal Tuple<INamedTypeSymbol, TypeSyntax> GetCollectionType(INamedTypeSymbol symbol)
        {
            for (var ctype = symbol; ctype != null; ctype = ctype.BaseType)
            {
                if (ctype.OriginalDefinition.Equals(this.ObservableCollectionSymbol))
                {
					var wrapper = this.ObservableCollectionWrapper.WithRight(
						((GenericNameSyntax)this.ObservableCollectionWrapper.Right).WithTypeArgumentList(
							SyntaxFactory.TypeArgumentList(
								SyntaxFactory.SingletonSeparatedList(
									this.QualifiedRenameVisitor.Visit(
										ctype.TypeArguments[0])))));
					return Tuple.Create(ctype, (TypeSyntax)wrapper);
                }
            }
            
            return null;
        }
        #endregion // GetCollectionType

        #region GetDefaultValue
        private ExpressionSyntax GetDefaultValue(ITypeSymbol propertyType, string attributeValue)
        {
            // Both a null attribute value and the literal text "null" produce a null literal.
            if (attributeValue == null || attributeValue == "null")
                return (ExpressionSyntax)this.SyntaxGenerator.NullLiteralExpression();

            var nonNullableType = (propertyType.GetUnderlyingType() ?? propertyType) as INamedTypeSymbol;
            if (nonNullableType != null)
            {
                if (nonNullableType.EnumUnderlyingType != null)
                {
                    // Enum values are matched by capitalizing the first character. For example,
                    // "left" looks up the member Left. Anything that is not a static field falls
                    // through to null.
                    string memberName = GeneratorUtilities.ToFirstCharUpper(attributeValue);
                    var member = nonNullableType.GetMembers(memberName).FirstOrDefault();
                    if (member is IFieldSymbol && member.IsStatic)
                        return QualifiedRenameVisitor.Visit(member);
                }
                else
                {
                    bool isNamedPrimitive = false;
                    switch (nonNullableType.SpecialType)
                    {
                        case SpecialType.System_Object:
                        case SpecialType.System_String:
                            // Object and string defaults are emitted as string literals of the
                            // attribute text.
                            return (ExpressionSyntax)this.SyntaxGenerator.LiteralExpression(attributeValue);

                        case SpecialType.System_Boolean:
                        case SpecialType.System_Char:
                        case SpecialType.System_SByte:
                        case SpecialType.System_Int16:
                        case SpecialType.System_Int32:
                        case SpecialType.System_Int64:
                        case SpecialType.System_Byte:
                        case SpecialType.System_UInt16:
                        case SpecialType.System_UInt32:
                        case SpecialType.System_UInt64:
                        case SpecialType.System_Single:
                        case SpecialType.System_Double:
                        case SpecialType.System_IntPtr:
                        case SpecialType.System_UIntPtr:
                        case SpecialType.System_DateTime:
                        case SpecialType.System_Decimal:
                            isNamedPrimitive = true;
                            break;
                        default:
                            break;
                    }

                    if (isNamedPrimitive)
                    {
                        // Members of primitive types are matched ignoring case. For example,
                        // "maxvalue" finds MaxValue.
                        var member = nonNullableType.GetMembers()
                            .Where(s => string.Equals(s.Name, attributeValue, StringComparison.InvariantCultureIgnoreCase))
                            .FirstOrDefault();
                        if (member == null)
                        {
                            this.LogError(string.Format("Unable to obtain a member '{1}' on type '{0}' identified by a WidgetDefaultValueAttribute.",
                                                            nonNullableType.Name,
                                                            attributeValue));
                        }
                        else
                        {
                            switch (member.Kind)
                            {
                                case SymbolKind.Field:
                                case SymbolKind.Property:
                                    return QualifiedRenameVisitor.Visit(member);         
                                default:
                                    this.LogError(string.Format("The member '{1}' on type '{0}' identified by a WidgetDefaultValueAttribute is not a property or field. It is a '{2}' which isn't currently supported.",
                                                    nonNullableType.Name,
                                                    member.Name,
                                                    member.Kind));
                                    
                                    break;
                            }
                        }
                    }
                }
            }
            
            return null;
        }

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the dynamic default value for the property given.
        /// </summary>
        /// <param name="implementationOwnerExpression">The expression identifying the implementation object that is the target of the function.</param>
        /// <param name="symbol">The parent property that has the DynamicDefaultValueAttribute attribute.</param>
        /// <param name="childProperty">The child property.</param>
        /// <param name="convertTypes">True if types should be converted.</param>
        /// <returns>The resulting expression.</returns>
        internal ExpressionSyntax GetDynamicDefaultValue(
            ExpressionSyntax implementationOwnerExpression,
            IPropertySymbol symbol,
            SplitPropertyItem childProperty = null,
            bool convertTypes = true)
        {
            return this.GetDynamicDefaultValue(implementationOwnerExpression, symbol, childProperty == null ? null : childProperty.AssociatedProperty, convertTypes);
        }

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the dynamic default value for the property given.
        /// </summary>
        /// <param name="implementationOwnerExpression">The expression identifying the implementation object that is the target of the function.</param>
        /// <param name="symbol">The parent property that has the DynamicDefaultValueAttribute attribute.</param>
        /// <param name="childProperty">The child property.</param>
        /// <param name="convertTypes">True if types should be converted.</param>
        /// <returns>The resulting expression.</returns>
        internal ExpressionSyntax GetDynamicDefaultValue(
            ExpressionSyntax implementationOwnerExpression,
            IPropertySymbol symbol,
            IPropertySymbol childProperty = null,
            bool convertTypes = true)
        {
            var propertySymbol = childProperty ?? symbol;
            var attribute = AttributeUtilities.GetAttribute(propertySymbol.GetAttributes(), typeof(System.Runtime.CompilerServices.DynamicDefaultValueAttribute).Name);
            // Returns null when the property, or the child when given, has no DynamicDefaultValue
            // attribute.
            if (attribute == null)
                return null;

            // The accessor name is "GetDefault" plus the parent name, plus the child name when one
            // is given. For example, parent Font with child Size gives GetDefaultFontSize.
            string methodName = "GetDefault";
            methodName += symbol.Name;

            if (symbol != propertySymbol)
                methodName += propertySymbol.Name;

            // Get the value
            ExpressionSyntax result = GeneratorUtilities.CreateMethodInvocation(methodName, implementationOwnerExpression);

            // If it requires conversion then do so.
            if (convertTypes)
                result = this.ConvertFromType(propertySymbol.Type, result, null, null);

            return result;
        }
        #endregion // GetDefaultValue


        #region GetEditorBrowsableExAttributeList

        internal AttributeListSyntax GetEditorBrowsableAdvancedAttributeList()
        {
            var generator = SyntaxGenerator;
            return
                (AttributeListSyntax)generator.Attribute(typeof(EditorBrowsableAttribute).FullName,
                    generator.AttributeArgument(
                        SyntaxFactory.MemberAccessExpression(
                                SyntaxKind.SimpleMemberAccessExpression,
                                SyntaxFactory.MemberAccessExpression(
                                    SyntaxKind.SimpleMemberAccessExpression,
                                    SyntaxFactory.MemberAccessExpression(
                                        SyntaxKind.SimpleMemberAccessExpression,
                                        SyntaxFactory.IdentifierName("System"),
                                        SyntaxFactory.IdentifierName("ComponentModel")),
                                    SyntaxFactory.IdentifierName("EditorBrowsableState")),
                                SyntaxFactory.IdentifierName("Advanced")))
                ).WithTrailingTrivia(SyntaxFactory.ElasticCarriageReturnLineFeed);

        }
        #endregion // GetEditorBrowsableExAttributeList

        #region GetGeneratedCodeAttributeList
        internal AttributeListSyntax GetGeneratedCodeAttributeList()
        {
            var generator = SyntaxGenerator;
            return
                (AttributeListSyntax)generator.Attribute(typeof(System.CodeDom.Compiler.GeneratedCodeAttribute).FullName,
                    generator.AttributeArgument(generator.LiteralExpression("Infragistics.ApiGenerator")),
                    generator.AttributeArgument(generator.LiteralExpression(typeof(ApiGenerator).Assembly.GetName().Version.ToString()))
                ).WithTrailingTrivia(SyntaxFactory.ElasticCarriageReturnLineFeed);
        }
        #endregion // GetGeneratedCodeAttributeList

        #region GetIfDef

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the compilation constant for the <see cref="IfDefAttribute"/>.
        /// </summary>
        /// <param name="relatedSymbol">The symbol which is the target of a call.</param>
        /// <returns>The resulting value.</returns>
        internal string GetIfDef(ISymbol relatedSymbol)
        {
            // A null symbol has no compilation constant.
            if (relatedSymbol == null)
                return null;

            return this.AttributeInfo.GetCompilationConstant(relatedSymbol);
        }
        #endregion // GetIfDef

        #region GetIfDefExpression

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the compilation constant expression for the related symbol
        /// </summary>
        /// <param name="relatedSymbol">The symbol which is the target of a call.</param>
        /// <returns>The resulting value.</returns>
        internal ExpressionSyntax GetIfDefExpression(INamedTypeSymbol relatedSymbol)
        {
            var typeInfo = this.GetTypeInfo(relatedSymbol);
            if (typeInfo == null)
                return null;

            return typeInfo.CompilationConstant;
        }
        #endregion // GetIfDefExpression

        #region GetMappedType
        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).
        
        /// <summary>
        /// Gets the mapped type.
        /// </summary>
        /// <param name="type">The <see cref="TypeSyntax"/> of the type.</param>
        /// <param name="qualified">Indicates whether the type name is to be qualified</param>
        /// <param name="renameTypes">Indicates whether types which have been renamed are to be mapped.</param>
        /// <returns>The type.</returns>
        internal TypeSyntax GetMappedType(
            TypeSyntax type,
            bool qualified,
            bool renameTypes = true)
        {
            var symbol = this.GetSemanticModel(type.SyntaxTree).GetSymbolInfo(type).Symbol;
            if (symbol != null)
            {
                // When the type names an attribute, the symbol resolves to its constructor, so the
                // containing type is used instead.
                if (type.Parent is AttributeSyntax)
                {
                    // The type syntax is an instance of the attribute. We are corrrecting to the attribute type itself.
                    symbol = symbol.ContainingType;
                }

                SyntaxSymbolVisitor visitor;
                if (qualified)
                {
                    if (renameTypes)
                        visitor = this.QualifiedRenameVisitor;
                    else
                        visitor = SyntaxSymbolVisitor.DefaultWithQualifiers;
                }
                else
                {
                    if (renameTypes)
                        visitor = this.UnqualifiedRenameVisitor;
                    else
                        visitor = SyntaxSymbolVisitor.DefaultWithoutQualifiers;
                }

                // Falls back to the original syntax when the visitor produces nothing.
                return visitor.Visit(symbol) ?? type;
            }
            
            return type;
        }
        #endregion // GetMappedType

        #region GetMappedIdentifier

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the identifier to use as the new name of the input declaration.
        /// </summary>
        /// <param name="declaration">The declaration which presumably uses the <see cref="WidgetAttribute"/> to declare itself for inclusion.</param>
        /// <returns>The identifier to use as the name of the declaration renamed.</returns>
        internal SyntaxToken GetMappedIdentifier(BaseTypeDeclarationSyntax declaration)
        {
            GeneratorTypeInfo typeInfo;
            if (this.TryGetTypeInfo(declaration, out typeInfo))
            {
                var oldIdentifier = declaration.Identifier;
                return
                    SyntaxFactory.Identifier(
                        oldIdentifier.LeadingTrivia,
                        typeInfo.Name,
                        oldIdentifier.TrailingTrivia);
            }

            return declaration.Identifier;
        }

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the identifier to use as the new name of the input declaration.
        /// </summary>
        /// <param name="declaration">The declaration which presumably uses the <see cref="WidgetAttribute"/> to declare itself for inclusion.</param>
        /// <returns>The identifier to use as the name of the declaration renamed.</returns>
        internal SyntaxToken GetMappedIdentifier(DelegateDeclarationSyntax declaration)
        {
            GeneratorTypeInfo typeInfo;
            if (this.TryGetTypeInfo(declaration, out typeInfo))
            {
                var oldIdentifier = declaration.Identifier;
                return
                    SyntaxFactory.Identifier(
                        oldIdentifier.LeadingTrivia,
                        typeInfo.Name,
                        oldIdentifier.TrailingTrivia);
            }

            return declaration.Identifier;
        }
        #endregion // GetMappedIdentifier

        #region GetMemberIdentifier

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the member identifier.
        /// </summary>
        /// <param name="identifier">The identifier.</param>
        /// <returns>The identifier.</returns>
        internal SyntaxToken GetMemberIdentifier(SyntaxToken identifier)
        {
            var semanticModel = this.GetSemanticModel(identifier.SyntaxTree);
            ISymbol symbol = semanticModel.GetDeclaredSymbol(identifier.Parent);

            if (symbol != null)
                return this.GetMemberName(symbol).Identifier;

            return identifier;
        }
        #endregion // GetMemberIdentifier

        #region GetMemberName

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the actual member name to use.
        /// </summary>
        /// <param name="symbol">The symbol.</param>
        /// <returns>The value to use in the output.</returns>
        internal IdentifierNameSyntax GetMemberName(ISymbol symbol)
        {
            IdentifierNameSyntax result;
            // Explicit renames take precedence over split-property names.
            if (RenamedMembers.TryGetValue(symbol, out result))
                return result;

            if (symbol.Kind == SymbolKind.Property)
            {
                var propertySymbol = (IPropertySymbol)symbol;
                var splitPropertyInfo = this.GetSplitPropertyInfo(propertySymbol);
                if (!splitPropertyInfo.IsDefaultOrEmpty)
                {
                    int tmp = 0;

                    // A temporary preferred index can choose which split item's name stands for
                    // the property. It applies only while it names this exact symbol. Otherwise
                    // the first split item, at index 0, is used.
                    if (this.TempPreferredPropertyRenameIndex != null &&
                        this.TempPreferredPropertyRenameIndex.Item1 == symbol)
                    {
                        tmp = this.TempPreferredPropertyRenameIndex.Item2;
                    }

                    // We are using the name of the preferred property
                    return SyntaxFactory.IdentifierName(splitPropertyInfo[tmp].Name);
                }
            }

            return SyntaxFactory.IdentifierName(symbol.Name);
        }
        #endregion // GetMemberName

        #region GetMemberNameFromAttribute

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the member name or <c>null</c> if none was specified.
        /// </summary>
        /// <param name="symbol">The symbol.</param>
        /// <returns>The member name or <c>null</c>.</returns>
        internal string GetMemberNameFromAttribute(ISymbol symbol)
        {
            return this.AttributeInfo.GetMemberName(symbol);
        }
        #endregion // GetMemberNameFromAttribute

        #region GetPixelBasedType
        internal PixelBasedType? GetPixelBasedType(
            ISymbol fieldOrPropertySymbol,
            IGTypeSymbol internalPropertyType,
            SplitPropertyItem splitPropertyItem)
        {
            if (splitPropertyItem != null)
            {
                // Split items flagged as Sp-based return immediately. Otherwise the check moves to
                // the property they are associated with, and null is returned if there is none.
                if (splitPropertyItem.Info.HasFlag(SplitPropertyItemFlags.SpPixelBased))
                    return PixelBasedType.Sp;

                fieldOrPropertySymbol = splitPropertyItem.AssociatedProperty;

                if (fieldOrPropertySymbol == null)
                    return null;
            }

            var pixelBasedType =
                AttributeUtilities.GetAttribute(
                    fieldOrPropertySymbol.GetAttributes(),
                    typeof(System.Runtime.CompilerServices.TreatAsDPAttribute).Name) == null ?
                        (PixelBasedType?)null :
                        PixelBasedType.Dip;

            if (pixelBasedType != null)
            {
                // Check the type of the property
                if (!this.IsValidPixelBasedPropertyType(internalPropertyType))
                {
                    this.LogError(fieldOrPropertySymbol,
                                  "The PixelBasedMember isn't currently supported for this datatype.");

                    // An unsupported type is logged and treated as not pixel-based. The base
                    // generator supports no types.
                    pixelBasedType = null;
                }
            }
            return pixelBasedType;
        }

        #endregion // GetPixelBasedType

        #region GetRootTypeInfoSymbol
        internal INamedTypeSymbol GetRootTypeInfoSymbol(INamedTypeSymbol symbol)
        {
            INamedTypeSymbol result = null;

            // This walks up the base chain and returns the topmost ancestor in an unbroken run of
            // types with non-conversion-only info. It returns null when the type itself has no
            // such info.
            for (; symbol != null; symbol = symbol.BaseType)
            {
                var generatorTypeInfo = this.GetTypeInfo(symbol, false);
                if (generatorTypeInfo == null || generatorTypeInfo.IsConversionOnly)
                    break;

                result = symbol;
            }

            return result;
        }
        #endregion // GetRootTypeInfoSymbol

        #region GetSemanticModel

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the <see cref="SemanticModel"/> for the <see cref="SyntaxTree"/> given.
        /// </summary>
        /// <param name="syntaxTree">The <see cref="SyntaxTree"/>.</param>
        /// <returns>The <see cref="SemanticModel"/>.</returns>
        internal SemanticModel GetSemanticModel(SyntaxTree syntaxTree)
        {
            return _semanticModelCache.GetSemanticModel(syntaxTree);
        }
        #endregion // GetSemanticModel

        #region GetSplitPropertyInfo

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the split property information if there is a split item for the specifiec symbol.
        /// </summary>
        /// <param name="symbol">The symbol </param>
        /// <param name="createIfNull">Indicates whether the split property information should be created if it doesn't exist yet.</param>
        /// <returns>The items which were split.</returns>
        internal ImmutableArray<SplitPropertyItem> GetSplitPropertyInfo(IPropertySymbol symbol, bool createIfNull = false)
        {
            ImmutableArray<SplitPropertyItem> existingValue;
            if (!this.SplitProperties.TryGetValue(symbol, out existingValue))
            {
                if (createIfNull)
                {
                    existingValue = this.CreateSplitPropertyInfo(symbol);
                    // Empty results are not cached, so with createIfNull they are recomputed on
                    // every call.
                    if (!existingValue.IsDefaultOrEmpty)
                    {
                        this.SplitProperties[symbol] = existingValue;
                    }                                                                                      
                    else
                    {
                        existingValue = ImmutableArray<SplitPropertyItem>.Empty;
                    }
                }
                else
                {
                    existingValue = ImmutableArray<SplitPropertyItem>.Empty;
                }
            }

            return existingValue;
        }
        #endregion // GetSplitPropertyInfo

        #region CreateSplitPropertyInfo

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the split property information if there is a split item for the specifiec symbol.
        /// </summary>
        /// <param name="symbol">The symbol </param>
        /// <returns>The items which were split.</returns>
        internal ImmutableArray<SplitPropertyItem> CreateSplitPropertyInfo(IPropertySymbol symbol)
        {
            return this.CreateSplitPropertyInfo(symbol, null);
        }

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Creates the split property information if there is a split item for the specifiec symbol.
        /// </summary>
        /// <param name="symbol">The symbol </param>
        /// <param name="substitutions">Items used to identify the current split property being processed.</param>
        /// <returns>The items which were split.</returns>
        internal virtual ImmutableArray<SplitPropertyItem> CreateSplitPropertyInfo(IPropertySymbol symbol, string[] substitutions)
        {
            // The base generator splits only flattened properties, and returns an empty array when
            // there are none.
            var flattenedItems = this.FlattenedPropertyHelper.CreateFlattenedProperties(symbol);

            if (!flattenedItems.IsDefaultOrEmpty)
                return flattenedItems;

            return ImmutableArray<SplitPropertyItem>.Empty;
        }
        #endregion // CreateSplitPropertyInfo

        #region GetBaseTypeInfo
        internal GeneratorTypeInfo GetBaseTypeInfo(INamedTypeSymbol symbol)
        {
            if (symbol == null || symbol.BaseType == null)
                return null;

            return this.GetTypeInfo(symbol.BaseType, true);
        }
        #endregion // GetBaseTypeInfo

        #region GetTypeInfo

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the type information for the specified type.
        /// </summary>
        /// <param name="type">The <see cref="BaseTypeDeclarationSyntax"/></param>
        /// <returns>The <see cref="GeneratorTypeInfo"/> if it exists or <c>null</c> otherwise.</returns>
        internal GeneratorTypeInfo GetTypeInfo(BaseTypeDeclarationSyntax type)
        {
            GeneratorTypeInfo typeInfo;
            if (this.TryGetTypeInfo(type, out typeInfo))
            {
                return typeInfo;
            }

            return null;
        }

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the type information for the specified type.
        /// </summary>
        /// <param name="type">The <see cref="BaseTypeDeclarationSyntax"/></param>
        /// <param name="typeInfo">The associated <see cref="GeneratorTypeInfo"/> </param>
        /// <returns><c>true</c> if the generated info was created, <c>false</c> otherwise.</returns>
        internal bool TryGetTypeInfo(BaseTypeDeclarationSyntax type, out GeneratorTypeInfo typeInfo)
        {
            var symbol = this.GetSemanticModel(type.SyntaxTree).GetDeclaredSymbol(type);
            return this.TryGetTypeInfo(symbol, out typeInfo);
        }

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the type information for the specified type.
        /// </summary>
        /// <param name="type">The <see cref="DelegateDeclarationSyntax"/></param>
        /// <param name="typeInfo">The associated <see cref="GeneratorTypeInfo"/> which is source compatible</param>
        /// <returns><c>true</c> if the generated info was created, <c>false</c> otherwise.</returns>
        internal bool TryGetTypeInfo(DelegateDeclarationSyntax type, out GeneratorTypeInfo typeInfo)
        {
            var symbol = this.GetSemanticModel(type.SyntaxTree).GetDeclaredSymbol(type);
            return this.TryGetTypeInfo(symbol, out typeInfo);
        }
        #endregion // GetTypeInfo

        #region GetTypeInfo

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the type information for the specified symbol.
        /// </summary>
        /// <param name="symbol">The <see cref="INamedTypeSymbol"/> to retrieve the type info for.</param>
        /// <param name="ignoreConversionOnly">If true, and the symbol represents a conversion only type the function will return null instead of the conversion only type information.</param>
        /// <returns>The associate <see cref="GeneratorTypeInfo"/> if it is a known type which is converted.</returns>
        internal GeneratorTypeInfo GetTypeInfo(ISymbol symbol, bool ignoreConversionOnly = false)
        {
            GeneratorTypeInfo typeInfo;
            if (this.TryGetTypeInfo(symbol, out typeInfo))
            {
                if (ignoreConversionOnly && typeInfo.IsConversionOnly)
                    return null;

                return typeInfo;
            }

            return null;
        }

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets the type information for the specified type.
        /// </summary>
        /// <param name="symbol">The <see cref="INamedTypeSymbol"/> to retrieve the type info for.</param>
        /// <param name="typeInfo">The associate <see cref="GeneratorTypeInfo"/></param>
        /// <returns><c>true</c> if the generated info was created, <c>false</c> otherwise.</returns>
        internal bool TryGetTypeInfo(ISymbol symbol, out GeneratorTypeInfo typeInfo)
        {
            INamedTypeSymbol namedTypeSymbol = symbol as INamedTypeSymbol;
            if (namedTypeSymbol == null)
            {
                typeInfo = null;
            }
            else
            {
                if (namedTypeSymbol is IErrorTypeSymbol)
                {
                    var error = (IErrorTypeSymbol)namedTypeSymbol;
                    this.LogMessage(symbol, string.Format("Error symbol with CandidateReason '{0}' for '{1}'", error.CandidateReason, symbol.Name));

                    foreach (ISymbol candidateSymbol in error.CandidateSymbols)
                    {
                        this.LogMessage(symbol, string.Format("Candidate: {0}, Namespace: {1}, Assembly: {2}", candidateSymbol.Name, candidateSymbol.ContainingNamespace, candidateSymbol.ContainingAssembly));
                    }
                }

                // Entries are keyed by the original definition, so every constructed form of a
                // generic type shares one entry.
                var originalDefinition = namedTypeSymbol.OriginalDefinition;
                if (!this.GeneratorTypes.TryGetValue(originalDefinition, out typeInfo))
                {
                    if (originalDefinition.ContainingAssembly != null)
                    {
                        // Impl note: This value is used to determine whether to generate a separate class or realias a class back to itself.
                        // Since we can't implicitly compare symbols without a known compilation we currently have to perform the check using the
                        // Equals comparison. See: http://stackoverflow.com/questions/19843184/how-can-i-determine-whether-roslyn-symbols-belong-to-the-same-compilation
                        bool isSourceAssembly = originalDefinition.ContainingAssembly.Equals(this.Compilation.Assembly);
                        typeInfo = this.TypeInfoFromSymbol(originalDefinition, isSourceAssembly);
                    }
                    else
                    {
                        this.LogMessage(symbol, "The ContainingAssembly is null for " + symbol.Name);
                    }

                    // A null typeInfo is registered too. This caches the negative answer, so the
                    // attribute walk in TypeInfoFromSymbol runs once per type instead of on every
                    // lookup.
                    this.RegisterTypeInfo(originalDefinition, typeInfo);
                }
                else if ((typeInfo == null && !originalDefinition.Equals(namedTypeSymbol)))
                {
                    if (!this.GeneratorTypes.TryGetValue(namedTypeSymbol, out typeInfo))
                    {
                        var collectionType = this.GetCollectionType(namedTypeSymbol);
                        if (collectionType != null)
                        {
                            var typeArg = collectionType.Item1.TypeArguments[0] as INamedTypeSymbol;
                            var typeArgInfo = typeArg == null ? null : this.GetTypeInfo(typeArg);
                            // The collection wrapper is only used when the element type converts
                            // through the reference conversion. Its conversions are compared by
                            // delegate equality against ReferenceConversion, so custom delegates
                            // registered through AddConversion never qualify.
                            if (typeArgInfo != null &&
                                typeArgInfo.ConvertFromInternal == this.ReferenceConversion.Item2 &&
                                typeArgInfo.ConvertToInternal == this.ReferenceConversion.Item1)
                            {
                                // The utility type is generic over the internal element type and
                                // the public element type, in that order.
                                var utilClass = GeneratorUtilities.GetNamedType("ConversionUtilities", this.CompilerServicesNamespace.ToString(), SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(typeArg), this.QualifiedRenameVisitor.Visit(typeArg));

                                TypeConversion convertToInternal = (s, e, i) =>
                                {
                                    return SyntaxFactory.CastExpression(
                                        SyntaxSymbolVisitor.DefaultWithQualifiers.Visit(symbol),
                                        GeneratorUtilities.CreateMethodInvocation("GetInternalCollection", utilClass, e));
                                };

                                TypeConversion convertFromInternal = (s, e, i) =>
                                {
                                    return GeneratorUtilities.CreateMethodInvocation("GetPublicCollection", utilClass, e);
                                };

                                typeInfo = new GeneratorTypeInfo(symbol.Name, "ObservableCollectionWrapper", ((NameSyntax)this.ObservableCollectionWrapper.Left).ToString(), convertToInternal, convertFromInternal, false, null, true);
                                // This info is returned without being registered, so it is built
                                // again on every lookup of this constructed type.
                                return true;
                            }
                        }

                        // Collection types that do not qualify are registered, possibly as null,
                        // under the constructed type, so later lookups stop at the TryGetValue
                        // above.
                        this.RegisterTypeInfo(namedTypeSymbol, typeInfo);
                    }
                }
            }

            return typeInfo != null;
        }
        #endregion // GetTypeInfo

        #region Initialize

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Initializes this instance.
        /// </summary>
        internal void Initialize()
        {
            // A second call logs an error and does nothing more, so types are built only once per
            // instance.
            this.LogErrorIf(this._isInitialized, "The API generator should not be reused and should not be initialized twice.");

            if (!this._isInitialized)
            {
                this._isInitialized = true;
                this.InitializeOverride();
            }
        }

        protected virtual void InitializeOverride()
        {
            // Create the types up front
            var visitor = new ApiGeneratorVisitor(this);
            foreach (var documentSyntaxTree in this.Compilation.SyntaxTrees)
            {
                // Visiting every syntax tree up front registers all widget types before any
                // conversion looks them up.
                visitor.Visit(documentSyntaxTree.GetRoot(this.CancellationToken));
            }
        }
        #endregion // Initialize

        #region InitializeTypeInfo

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Initializes the type information.
        /// </summary>
        /// <param name="typeInfo">The type info.</param>
        /// <param name="widgetAttribute">The widget attribute.</param>
        internal virtual void InitializeTypeInfo(GeneratorTypeInfo typeInfo, AttributeData widgetAttribute)
        {
        }
        #endregion // InitializeTypeInfo

        #region InvokeWidgetUtilitiesMethod

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Invokes the method.
        /// </summary>
        /// <param name="methodName">Name of the method.</param>
        /// <returns>The invokation.</returns>
        internal InvocationExpressionSyntax InvokeWidgetUtilitiesMethod(string methodName)
        {
            return SyntaxFactory.InvocationExpression(
                SyntaxFactory.MemberAccessExpression(
                SyntaxKind.SimpleMemberAccessExpression,
                SyntaxFactory.QualifiedName(
                    this.CompilerServicesNamespace,
                    SyntaxFactory.IdentifierName("WidgetUtilities")),
                    SyntaxFactory.IdentifierName(methodName)));
        }
        #endregion // InvokeWidgetUtilitiesMethod

        #region IsINPCEvent

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Determines whether the event is the INotifyPropertyChange.PropertyChanged event.
        /// </summary>
        /// <param name="eventSymbol">The <see cref="IEventSymbol"/>.</param>
        /// <returns>True if the property changed event.</returns>
        internal bool IsINPCEvent(IEventSymbol eventSymbol)
        {
            if (eventSymbol != null &&
                this.INotifyPropertyChangedSymbol != null &&
                eventSymbol.Name.EndsWith("PropertyChanged"))
            {
                // INotifyPropertyChanged declares one event, PropertyChanged, so the first event
                // member is that one.
                var firstMember = this.INotifyPropertyChangedSymbol.GetMembers().First(s => s.Kind == SymbolKind.Event);

                // A name ending in PropertyChanged is not enough: the event must be the one the
                // containing type actually uses to implement the interface event.
                ISymbol foundOverride = eventSymbol.ContainingType.FindImplementationForInterfaceMember(firstMember);
                if (foundOverride != null && foundOverride.Equals(eventSymbol))
                    return true;
            }
            return false;
        }
        #endregion // IsINPCEvent

        #region IsValidPixelBasedType
        internal virtual bool IsValidPixelBasedPropertyType(IGTypeSymbol type)
        {
            return false;
        }
        #endregion // IsValidPixelBasedType

        #region IsWidgetElement

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Determines whether the specified symbol has the <see cref="WidgetElementAttribute"/>.
        /// </summary>
        /// <param name="symbol">The symbol.</param>
        /// <returns><c>true</c> if the symbol has the attribute.</returns>
        internal static bool IsWidgetElement(INamedTypeSymbol symbol)
        {
            return AttributeUtilities.HasAttribute(symbol, WidgetElementAttribName);
        }
        #endregion // IsWidgetElement

        #region LogError

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Logs an error indicating a failure during operation of the generator.
        /// </summary>
        /// <param name="symbol">An associated <see cref="ISymbol"/> which will be automatically logged.</param>
        /// <param name="message">The error message</param>
        public void LogError(ISymbol symbol, string message)
        {
            this.LogHelper(LogType.Error, message, symbol);
        }

        /// <summary>
        /// Logs an error indicating a failure during operation of the generator.
        /// </summary>
        /// <param name="message">The message to associate with the error.</param>
        public void LogError(string message)
        {
            this.LogHelper(LogType.Error, message, (Location)null);
        }

        /// <summary>
        /// Checks an association and reports it as an error if <paramref name="condition"/> is true.
        /// </summary>
        /// <param name="condition">If <c>true</c> the <paramref name="message"/> will be logged as an error.</param>
        /// <param name="message">The message to associate with the error.</param>
        public void LogErrorIf(bool condition, string message)
        {
            if (condition)
            {
                this.LogError(message);
            }
        }

        /// <summary>
        /// Checks an association and reports it as an error if <paramref name="condition"/> is true.
        /// </summary>
        /// <param name="condition">If <c>true</c> the <paramref name="message"/> will be logged as an error.</param>
        /// <param name="symbol">An associated <see cref="ISymbol"/> which will be automatically logged.</param>
        /// <param name="message">The error message</param>
        public void LogErrorIf(bool condition, ISymbol symbol, string message)
        {
            if (condition)
                this.LogError(symbol, message);
        }

        /// <summary>
        /// Logs an error indicating a failure during operation of the generator.
        /// </summary>
        /// <param name="node">The node which has an association to an input file.</param>
        /// <param name="message">The error message</param>
        public void LogError(SyntaxNode node, string message)
        {
            this.LogHelper(LogType.Error, message, node);
        }

        /// <summary>
        /// Checks an association and reports it as an error if <paramref name="condition"/> is true.
        /// </summary>
        /// <param name="condition">If <c>true</c> the <paramref name="message"/> will be logged as an error.</param>
        /// <param name="node">The node which has an association to an input file.</param>
        /// <param name="message">The error message</param>
        public void LogErrorIf(bool condition, SyntaxNode node, string message)
        {
            if (condition)
            {
                this.LogError(node, message);
            }
        }
        #endregion // LogError

        #region LogHelper
        private enum LogType
        {
            Error,
            Warning,
            Message
        }

        private void LogHelper(LogType logType, string message, ISymbol symbol)
        {
            Location location = null;
            if (symbol != null)
            {
                // Declarations in files ending in .g.cs, and in trees with no path, are skipped,
                // so the reported location points at hand-written source when one exists.
                var syntaxReference = symbol.DeclaringSyntaxReferences.Where(n => n.SyntaxTree.FilePath != null && !n.SyntaxTree.FilePath.EndsWith(".g.cs")).FirstOrDefault();
                if (syntaxReference != null)
                {
                    location = syntaxReference.SyntaxTree.GetLocation(syntaxReference.Span);
                }
            }

            this.LogHelper(logType, message, location);
        }

        private void LogHelper(LogType logType, string message, SyntaxNode node)
        {
            this.LogHelper(logType, message, node == null ? (Location)null : node.SyntaxTree.GetLocation(node.Span));
        }

        private void LogHelper(LogType logType, string message, Location location)
        {
            // Every message is prefixed with the concrete generator's type name, so output from
            // derived generators can be told apart.
            message = "[" + this.GetType().Name + "] " + message;
            if (location == null)
            {
                switch (logType)
                {
                    case LogType.Error:
                        this.Logger.LogError(message, (object[])null);
                        break;
                    case LogType.Message:
                        this.Logger.LogMessage(message, (object[])null);
                        break;
                    case LogType.Warning:
                        this.Logger.LogWarning(message, (object[])null);
                        break;
                }
            }
            else
            {
                var filePath = location.SourceTree.FilePath;
                var lineSpan = location.GetLineSpan();
                // Roslyn positions are zero-based, but the logger takes one-based values. For
                // example, line 0, character 4 is reported as line 1, column 5.
                var startLine = lineSpan.StartLinePosition.Line + 1;
                var startOffset = lineSpan.StartLinePosition.Character + 1;
                var endLine = lineSpan.EndLinePosition.Line + 1;
                var endOffset = lineSpan.EndLinePosition.Character + 1;

                switch (logType)
                {
                    case LogType.Error:
                        this.Logger.LogError(string.Empty, string.Empty, string.Empty, filePath, startLine, startOffset, endLine, endOffset, message, (object[])null);
                        break;
                    case LogType.Message:
                        this.Logger.LogMessage(string.Empty, string.Empty, string.Empty, filePath, startLine, startOffset, endLine, endOffset, message, (object[])null);
                        break;
                    case LogType.Warning:
                        this.Logger.LogWarning(string.Empty, string.Empty, string.Empty, filePath, startLine, startOffset, endLine, endOffset, message, (object[])null);
                        break;
                }
            }
        }
        #endregion // LogHelper

        #region LogMessage

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Logs an informational message during operation of the generator.
        /// </summary>
        /// <param name="symbol">An associated <see cref="ISymbol"/> which will be automatically logged.</param>
        /// <param name="message">The message to log.</param>
        public void LogMessage(ISymbol symbol, string message)
        {
            this.LogHelper(LogType.Message, message, symbol);
        }
        #endregion // LogMessage

        #region LogWarning

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Logs a warning during operation of the generator.
        /// </summary>
        /// <param name="symbol">An associated <see cref="ISymbol"/> which will be automatically logged.</param>
        /// <param name="message">The warning message.</param>
        public void LogWarning(ISymbol symbol, string message)
        {
            this.LogHelper(LogType.Warning, message, symbol);
        }

        #endregion // LogWarning

        #region NeedsPropertySetter

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Determines whether the property setter is needed given the property symbol and the optional split item it represents.
        /// </summary>
        /// <param name="symbol">The property symbol</param>
        /// <param name="splitItem">The split property, if any.</param>
        /// <returns><c>true</c> if a property setter is required, <c>false</c> otherwise.</returns>
        internal bool NeedsPropertySetter(IPropertySymbol symbol, SplitPropertyItem splitItem)
        {
            if (splitItem != null)
            {
                return splitItem.Info.Setter != null;
            }

            return symbol != null && symbol.SetMethod != null && this.ShouldIncludeMember(symbol.SetMethod);
        }
        #endregion // NeedsPropertySetter

        #region OnGeneratorTypeRegistered
        internal virtual void OnGeneratorTypeRegistered(GeneratorTypeInfo typeInfo)
        {
            // Only renamed types whose original name starts with "Xam", ignoring case, have their
            // old name replaced in XML comment text.
            if (typeInfo.OriginalName != typeInfo.Name && typeInfo.OriginalName.StartsWith("Xam", StringComparison.InvariantCultureIgnoreCase))
            {
                this.XmlCommentRenameTable[typeInfo.OriginalName] = typeInfo.Name;
            }
        }
        #endregion // OnGeneratorTypeRegistered

        #region RegisterTypeInfo

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Registers the given type name with the specified information.
        /// </summary>
        /// <param name="symbol">The <see cref="INamedTypeSymbol"/> of the type.</param>
        /// <param name="typeInfo">The <see cref="GeneratorTypeInfo"/> for the type.</param>
        internal void RegisterTypeInfo(
            INamedTypeSymbol symbol,
            GeneratorTypeInfo typeInfo)
        {
            // Suppressed types go only into SuppressedTypes and are not added to GeneratorTypes.
            if (typeInfo != null && typeInfo.IsSuppressed)
            {
                this.SuppressedTypes.Add(symbol);
            }
            else
            {
                this.GeneratorTypes[symbol] = typeInfo;
                if (typeInfo != null)
                {
                    this.OnGeneratorTypeRegistered(typeInfo);
                }
            }


        }
        #endregion // RegisterTypeInfo

        #region ShouldImplementINotifyPropertyChanged
        protected internal virtual bool ShouldImplementINotifyPropertyChanged()
        {
            return false;
        }
        #endregion // ShouldImplementINotifyPropertyChanged

        #region ShouldIncludeMember

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Determines whether the specified symbol should be included.
        /// </summary>
        /// <param name="symbol">The source item.</param>
        /// <returns>True if it will be included.</returns>
        protected internal virtual bool ShouldIncludeMember(ISymbol symbol)
        {
            // When the generator implements INotifyPropertyChanged itself, the source's own
            // interface and its PropertyChanged event are excluded to avoid duplicates.
            if (symbol != null && this.ShouldImplementINotifyPropertyChanged())
            {
                if (symbol.Equals(this.INotifyPropertyChangedSymbol))
                {
                    return false;
                }

                if (symbol.Kind == SymbolKind.Event && this.IsINPCEvent((IEventSymbol)symbol))
                {
                    return false;
                }
            }

            // Impl note: We should remove this second check for public privates but yet need
            // to figure out whether we actually need to generate the pass through methods
            // for them.
            if (symbol.DeclaredAccessibility != Accessibility.Public)
            {
                bool passesPrivateMemberCheck;
                switch (symbol.Kind)
                {
                    case SymbolKind.Event:
                    case SymbolKind.Property:
                        {
                            // A non-public event or property is kept only if it explicitly
                            // implements an interface that is public or is itself being generated.
                            passesPrivateMemberCheck = this.WillBePublicInterfaceImplementation(symbol);
                        }
                        break;
                    case SymbolKind.Method:
                        {
                            var methodSymbol = (IMethodSymbol)symbol;
                            switch (methodSymbol.MethodKind)
                            {
                                case MethodKind.ExplicitInterfaceImplementation:
                                    {
                                        passesPrivateMemberCheck = this.WillBePublicInterfaceImplementation(symbol);
                                    }
                                    break;
                                case MethodKind.PropertyGet:
                                case MethodKind.PropertySet:
                                    {
                                        // Accessors follow the inclusion rule of the property or
                                        // event they belong to.
                                        passesPrivateMemberCheck = this.WillBePublicInterfaceImplementation(methodSymbol.AssociatedSymbol);
                                    }
                                    break;
                                case MethodKind.Constructor:
                                    {
                                        if (!methodSymbol.IsStatic &&
                                            methodSymbol.ContainingType.TypeKind == TypeKind.Class &&
                                            (methodSymbol.DeclaredAccessibility == Accessibility.Internal
                                            || methodSymbol.DeclaredAccessibility == Accessibility.ProtectedOrInternal)
                                           )
                                        {
                                            // Of the non-public constructors, only parameterless,
                                            // internal or protected internal, instance
                                            // constructors of classes are included. Every other
                                            // constructor kind is excluded.
                                            if (methodSymbol.Parameters.Length == 0) // Only default constructors
                                                return true;
                                        }

                                        return false;
                                    }
                                default:
                                    {
                                        return false;
                                    }
                            }
                        }
                        break;
                    case SymbolKind.NamedType:
                        {
                            GeneratorTypeInfo generatorInfo;
                            // Non-public nested types are kept only when a non-null generator info
                            // is registered for them.
                            passesPrivateMemberCheck = this.GeneratorTypes.TryGetValue((INamedTypeSymbol)symbol, out generatorInfo) && generatorInfo != null;
                        }
                        break;
                    default:
                        {
                            return false;
                        }
                }

                if (!passesPrivateMemberCheck)
                    return false;
            }
            else
            {
                switch (symbol.Kind)
                {
                    case SymbolKind.Field:

                        var field = (IFieldSymbol)symbol;
                        // Members typed as DependencyProperty are never carried into the public
                        // API.
                        if (field.Type.Equals(this.DependencyPropertySymbol))
                            return false;

                        // When the option is set, public members whose type would not be public
                        // after generation are dropped, because they could not appear in a public
                        // signature.
                        if (this.SkipPublicMembersWithNonPublicTypes && !this.WillTypeBePublic(field.Type))
                            return false;
                        break;

                    case SymbolKind.Property:
                        var prop = (IPropertySymbol)symbol;

                        if (prop.Type.Equals(this.DependencyPropertySymbol))
                            return false;

                        if (this.SkipPublicMembersWithNonPublicTypes && !this.WillTypeBePublic(prop.Type))
                            return false;
                        break;
                }
            }

            // Skip anything with a suppress attribute
            if (this.AttributeInfo.HasSuppressMemberAttribute(symbol))
            {
#pragma warning disable CS0618 // Type or member is obsolete
                var prop = symbol as IPropertySymbol;
                // The suppress attribute is honoured except on properties that need a delegate
                // wrapper. Those stay included, and an error is logged.
                if (prop == null || !DelegateWrapperBuilder.NeedsPropertyWrapper(this, prop.Type))
#pragma warning restore CS0618 // Type or member is obsolete
                    return false;

                this.LogError(symbol, "Remove the suppress attribute");
            }

            // Overridden properties are never re-emitted. Overridden methods survive only when
            // they are object overrides.
            if (symbol.IsOverride && symbol.Kind == SymbolKind.Property)
            {
                return false;
            }
            else if (symbol.IsOverride && symbol.Kind == SymbolKind.Method)
            {
                bool isObjectOverride = false;
                switch (symbol.Name)
                {
                    case ApiGenerator.ObjectToStringMethodName:
                    case "GetHashCode":
                    case ApiGenerator.ObjectEqualsMethodName:
                        {
                            // For value types only ToString counts. Equals and GetHashCode
                            // overrides on structs are excluded.
                            if (symbol.Name == ApiGenerator.ObjectToStringMethodName || !symbol.ContainingType.IsValueType)
                                isObjectOverride = GeneratorUtilities.IsObjectOverride(symbol);
                        }
                        break;
                }

                if (!isObjectOverride)
                {
                    return false;
                }
            }

            // A non-public member that implements exactly one interface member is dropped when
            // that interface is suppressed.
            if (symbol.DeclaredAccessibility != Accessibility.Public)
            {
                var interfaceMembers = GeneratorUtilities.GetExplicitInterfaceImplementations(symbol);
                if (interfaceMembers.Count() == 1 && this.AttributeInfo.HasSuppressMemberAttribute(interfaceMembers.First().ContainingType))
                {
                    return false;
                }
            }

            // Members whose type failed to resolve are logged and excluded rather than emitted
            // with an error type.
            switch (symbol.Kind)
            {
                case SymbolKind.Event:

                    if (((IEventSymbol)symbol).Type.Kind == SymbolKind.ErrorType)
                    {
                        this.LogError(symbol, "It seems like the delegate for the event is missing.");
                        return false;
                    }

                    break;

                case SymbolKind.Property:

                    if (((IPropertySymbol)symbol).Type.Kind == SymbolKind.ErrorType)
                    {
                        this.LogError(symbol, "It seems like the definition for the type for the property is missing.");
                        return false;
                    }

                    break;
                case SymbolKind.Field:

                    if (((IFieldSymbol)symbol).Type.Kind == SymbolKind.ErrorType)
                    {
                        this.LogError(symbol, "It seems like the definition for the type for the field is missing.");
                        return false;
                    }

                    break;
            }

            return true;
        }
        #endregion // ShouldIncludeMember

        #region TryDefaultConvert

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Attempts to create a default conversion.
        /// </summary>
        /// <param name="internalType">The internal type.</param>
        /// <param name="expression">The expression.</param>
        /// <param name="convertTo">if set to <c>true</c> [convert to].</param>
        /// <param name="castDepth">The cast depth of the conversion.</param>
        /// <param name="invokingType">The <see cref="INamedTypeSymbol"/> for the type where the converstion is being invoked</param>
        /// <returns><c>true</c> if the expression was converted, <c>false</c> otherwise.</returns>
        private bool TryDefaultConvert(
            ITypeSymbol internalType,
            ref ExpressionSyntax expression,
            bool convertTo,
            int castDepth,
            INamedTypeSymbol invokingType)
        {
            ITypeSymbol typeArg = null;

            switch (internalType.TypeKind)
            {
                case TypeKind.Array:
                    {
                        var arrayType = (IArrayTypeSymbol)internalType;
                        // Multi-dimensional arrays are reported and left with typeArg null, so
                        // this method returns false for them and the expression is not converted.
                        this.LogErrorIf(arrayType.Rank != 1, internalType, "Currently the conversion logic only supports single dimension arrays.");
                        if (arrayType.Rank == 1)
                        {
                            typeArg = arrayType.ElementType;
                        }
                    }
                    break;
                case TypeKind.Struct:
                    {
                        // Is Nullable?
                        if (internalType.OriginalDefinition != null)
                        {
                            switch (internalType.OriginalDefinition.SpecialType)
                            {
                                case SpecialType.System_Nullable_T:
                                    {
                                        // For Nullable<T> the single type argument becomes the
                                        // element that the generic Convert path converts.
                                        typeArg = ((INamedTypeSymbol)internalType).TypeArguments[0];

                                        // See if we know how to convert
                                        var typeArgInfo = this.GetTypeInfo(typeArg);
                                        if (typeArgInfo != null)
                                        {
                                            var conversion = convertTo ?
                                                typeArgInfo.ConvertToInternal :
                                                typeArgInfo.ConvertFromInternal;

                                            // Only enum conversions are applied directly to the
                                            // whole nullable value, because a cast between
                                            // nullable enums converts the null case as well. Any
                                            // other conversion falls through to the per-element
                                            // Convert path below.
                                            if (conversion == this.EnumConversion.Item1 ||
                                                conversion == this.EnumConversion.Item2)
                                            {
                                                expression = conversion(internalType, expression, invokingType);
                                                return true;
                                            }
                                        }
                                    }
                                    break;
                            }
                        }
                    }
                    break;
            }

            // Anything to convert?
            if (typeArg == null)
                return false;

            // The lambda parameter name carries the cast depth, so nested conversions such as an
            // array of nullable values get distinct names (__z0, __z1, ...). Without this, an
            // inner lambda would redeclare the outer lambda's parameter.
            var arg = "__z" + castDepth;
            var innerExpression = SyntaxFactory.IdentifierName(arg);
            var innerCode = convertTo ?
                this.ConvertToTypeOverride(
                typeArg,
                innerExpression,
                castDepth + 1,
                invokingType,
                null) :
                this.ConvertFromTypeOverride(
                typeArg,
                innerExpression,
                castDepth + 1,
                invokingType,
                null);

            // If the element conversion came back unchanged, or not at all, the element needs no
            // conversion. Wrapping it in a Convert call would do nothing, so this returns false
            // and the caller keeps the original expression.
            if (innerCode == null || innerCode == innerExpression)
                return false;

            expression =
                this.InvokeWidgetUtilitiesMethod("Convert")
                .WithArgumentList(new ExpressionSyntax[] 
                    { 
                        expression,
                        SyntaxFactory.ParenthesizedLambdaExpression(innerCode)
                        .WithParameterList(GeneratorUtilities.ToParameterList(arg))
                    }.ToArgumentList());

            return true;
        }
        #endregion // TryDefaultConvert

        #region TypeInfoFromSymbol

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Gets type information from the specified symbol.
        /// </summary>
        /// <param name="symbol">The <see cref="INamedTypeSymbol"/>.</param>
        /// <param name="autoGenerate">Gets or sets a value indicating whether to auto generate.</param>
        /// <returns>The info.</returns>
        internal GeneratorTypeInfo TypeInfoFromSymbol(INamedTypeSymbol symbol, bool autoGenerate = true)
        {
            // Impl note: Walk up to the base type until we locate the WidgetAttribute.

            var symbolIt = symbol;
            AttributeData result = null;
            while (symbolIt != null)
            {
                if (this.AttributeInfo.HasSuppressMemberAttribute(symbolIt))
                {
                    // This type is disabled for the erroredsymbols logic
                    return GeneratorTypeInfo.CreateSuppressedInfo(symbol);
                }

                result = this.AttributeInfo.GetWidgetAttribute(symbolIt);
                if (result != null)
                {
                    // A public type carrying the widget attribute is only used when IgnoreScope is
                    // true. Otherwise result is cleared. The break below still ends the walk, so
                    // base types are not searched after a public match.
                    if (symbolIt.DeclaredAccessibility == Accessibility.Public)
                    {
                        // Public types are only used when the widget attribute ignores the scope
                        if (result.NamedArguments.Where(p =>
                            p.Key == "IgnoreScope" &&
                            GeneratorUtilities.GetBool(p.Value) == true)
                            .Any())
                        {
                            // This is a valid widget attrib
                            break;
                        }

                        result = null;
                    }

                    break;
                }

                symbolIt = symbolIt.BaseType;
            }

            if (result != null)
            {
                // The name given in the attribute is used only when the attribute sits on this
                // exact type. When it was found on a base type, the type's own name is used, so
                // derived types do not take their base's public name.
                string widgetName = symbolIt == symbol ? result.GetWidgetName() : null;
                if (widgetName == null)
                {
                    widgetName = symbol.Name;
                }

                string newName = widgetName;
                string newNamespace = this.AttributeInfo.GetTargetNamespaceResolved(symbol);

                // Enums are converted with casts, other value types with the struct conversion,
                // and everything else with the reference conversion. Enum has to be tested first,
                // because enums are also value types.
                var conversion =
                    symbol.EnumUnderlyingType != null ? this.EnumConversion :
                    symbol.IsValueType ? this.structConversion :
                    this.ReferenceConversion;

                GeneratorTypeInfo baseInfo;
                // The base type's info is looked up first, so that its compilation constant is
                // inherited by this type.
                this.TryGetTypeInfo(symbol.BaseType, out baseInfo);

                var compilationConstant = baseInfo == null ? null : baseInfo.CompilationConstant;
                string ifDef = this.GetIfDef(symbol);

                if (!string.IsNullOrEmpty(ifDef))
                {
                    // The type's own constant is ANDed onto the inherited one. For example, base
                    // constant A and this type's ifDef B give "A && B". With no base constant, the
                    // result is just B.
                    compilationConstant = compilationConstant == null ?
                        (ExpressionSyntax)SyntaxFactory.IdentifierName(ifDef) :
                        SyntaxFactory.BinaryExpression(
                            SyntaxKind.LogicalAndExpression,
                            compilationConstant,
                            SyntaxFactory.IdentifierName(ifDef));
                }

                GeneratorTypeInfo info = new GeneratorTypeInfo(
                        symbol.Name,
                        newName,
                        newNamespace,
                        conversion.Item1,
                        conversion.Item2,
                        autoGenerate,
                        compilationConstant,
                        false);

                this.InitializeTypeInfo(info, result);

                // When the computed name matches the source type's display name, the generated
                // class would collide with the internal one, so this is logged. Subclasses of
                // PclApiGenerator are exempt from the check.
                if (String.Equals(info.FullName, symbol.ToDisplayString(null), StringComparison.CurrentCulture) &&
                    !(this is PclApiGenerator))
                {
                    LogError(symbol, String.Format("The calculated full name for {0} is the same as the source class. Either a different name should be provided for the new class to the WidgetAttribute or the WidgetNamespace attribute on the class or assembly so the new class is in a different namespace than the internal class.", info.FullName));
                }

                return info;
            }

            return null;
        }
        #endregion

        internal string UpdateCommentLiteral(String text)
        {
            // Null, empty and whitespace-only text is returned unchanged.
            if (!String.IsNullOrWhiteSpace(text))
            {
                // Replacements run in sequence, so the output of one pair can be matched again by
                // a later pair.
                foreach (var pair in this.XmlCommentRenameTable)
                {
                    string platformName = pair.Value;
                    text = text.Replace(
                        pair.Key,
                        platformName);
                }
            }

            return text;
        }

        #region WidgetUtilitiesConvertFromMethodName

        protected virtual string WidgetUtilitiesConvertFromMethodName
        {
            get { return "ToExternalObject"; }
        }
        #endregion // WidgetUtilitiesConvertFromMethodName

        #region WidgetUtilitiesConvertToMethodName

        protected virtual string WidgetUtilitiesConvertToMethodName
        {
            get { return "FromExternalObject"; }
        }
        #endregion // WidgetUtilitiesConvertToMethodName

        #region WillBePublicInterfaceImplementation

        internal bool WillBePublicInterfaceImplementation(ISymbol symbol)
        {
            var explicitInterfaceMembers = GeneratorUtilities.GetExplicitInterfaceImplementations(symbol);
            // One public or generated interface among the explicit implementations is enough.
            foreach (var item in explicitInterfaceMembers)
            {
                if (item.ContainingType.DeclaredAccessibility == Accessibility.Public)
                {
                    return true;
                }

                if (this.GetTypeInfo(item.ContainingType) != null) // It will be included.
                {
                    return true;
                }
            }

            return false;
        }
        #endregion // WillBePublicInterfaceImplementation

        #region WillTypeBePublic
        internal bool WillTypeBePublic(ITypeSymbol symbol)
        {
            // Non-public arrays and pointers are judged by their element type. Other kinds, such
            // as type parameters, count as public. Non-public named types count as public only if
            // they are being generated.
            if (symbol.DeclaredAccessibility == Accessibility.Public)
                return true;

            switch (symbol.TypeKind)
            {
                case TypeKind.Array:
                    return WillTypeBePublic(((IArrayTypeSymbol)symbol).ElementType);

                case TypeKind.Pointer:
                    return WillTypeBePublic(((IPointerTypeSymbol)symbol).PointedAtType);

                case TypeKind.Class:
                case TypeKind.Delegate:
                case TypeKind.Enum:
                case TypeKind.Interface:
                case TypeKind.Struct:
                    if (this.GetTypeInfo(symbol) == null) // Not part of the generation
                        return false;
                    break;

                default:
                    return true;
            }

            return true;
        }
        #endregion // WillTypeBePublic

        #region WithDocumentCommentAndAttributes

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).
        
        /// <summary>
        /// Modifies the supplied type with the document comment from the symbol.
        /// </summary>
        /// <typeparam name="T">The type </typeparam>
        /// <param name="symbol">The symbol to extract the document syntax from.</param>
        /// <param name="node">The node before being rewritten</param>
        /// <returns>The updated node.</returns>
        internal T WithDocumentCommentAndAttributes<T>(ISymbol symbol, T node)
            where T : SyntaxNode
        {
            // This is the default form for ordinary nodes: trivia is read from and written to the
            // node's leading trivia, and attributes are added through GeneratorUtilities.
            return this.WithDocumentCommentAndAttributes<T>(
                symbol,
                node,
                n => n.GetLeadingTrivia(),
                (n, t) => n.WithLeadingTrivia(t),
                (n, a) => (T)GeneratorUtilities.AddAttributeLists(n, a));
        }

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Modifies the supplied type with the document comment from the symbol.
        /// </summary>
        /// <typeparam name="T">The type </typeparam>
        /// <param name="symbol">The symbol to extract the document syntax from.</param>
        /// <param name="context">The context to update.</param>
        /// <param name="getCurrentLeadingTrivia">Function to retrieve the leading trivia of the context.</param>
        /// <param name="withLeadingTrivia">Function to apply new leading trivia to the context.</param>
        /// <param name="addAttributeLists">Function to add new attribute lists to the context.</param>
        /// <returns>The updated context.</returns>
        internal T WithDocumentCommentAndAttributes<T>(
            ISymbol symbol,
            T context,
            Func<T, SyntaxTriviaList> getCurrentLeadingTrivia,
            Func<T, SyntaxTriviaList, T> withLeadingTrivia,
            Func<T, AttributeListSyntax[], T> addAttributeLists)
        {
            foreach (var item in symbol.DeclaringSyntaxReferences)
            {
                var syntax = item.GetSyntax();
                // The walk goes up to the enclosing member declaration, because a field's
                // declaring syntax is its variable declarator, which carries no attributes or doc
                // trivia. It stops at the root if no member declaration exists.
                while (!(syntax is MemberDeclarationSyntax) && syntax.Parent != null)
                {
                    syntax = syntax.Parent;
                }

                var attributes = syntax == null ? SyntaxFactory.List<AttributeListSyntax>() : syntax.GetAttributes();

                if (syntax != null)
                {
                    if (syntax.HasStructuredTrivia || attributes.Count > 0)
                    {
                        var currentLeading = getCurrentLeadingTrivia(context);
                        SyntaxTriviaList leadingTrivia = currentLeading;

                        if (attributes.Count > 0)
                        {
                            var rewrittenAttributes = this.CommentRewriter.VisitList(attributes);
                            var remaining =
                                GeneratorUtilities.RemoveUnnecessaryTrivia(
                                    GeneratorUtilities.WithAttributeLists(syntax, SyntaxFactory.List<AttributeListSyntax>()).GetLeadingTrivia());

                            // All attributes were removed by the rewriter. Iterating backwards and
                            // inserting at index 0 keeps each attribute's leading trivia before
                            // its trailing trivia, and keeps the attributes in their original
                            // order.
                            if (rewrittenAttributes.Count == 0)
                            {
                                // There were originally attributes but they were all removed. We need to retain the trivia.
                                // The preprocessors contained in the attributes will have been hoisted to the leading trivia,
                                // so the two collections need to be merged
                                for (int i = attributes.Count - 1; i >= 0; i--)
                                {
                                    var attribute = attributes[i];
                                    remaining = remaining.InsertRange(0, this.CommentRewriter.VisitList(attribute.GetTrailingTrivia()).RemoveUnnecessaryTrivia().RemoveIfOnlyWhitespace());
                                    remaining = remaining.InsertRange(0, this.CommentRewriter.VisitList(attribute.GetLeadingTrivia()).RemoveUnnecessaryTrivia().RemoveIfOnlyWhitespace());
                                }

                                leadingTrivia = remaining;
                            }
                            else
                            {
                                // Leading region directives are dropped from the trivia that
                                // precedes the re-added attributes.
                                remaining = remaining.RemoveLeadingRegions();
                                context = withLeadingTrivia(context, remaining);
                                var rewrittenAttributeArray = rewrittenAttributes.ToArray();
                                // Only the first attribute list's leading trivia is cleaned,
                                // because that is where the member's preceding trivia sits.
                                rewrittenAttributeArray[0] = rewrittenAttributeArray[0].WithLeadingTrivia(rewrittenAttributeArray[0].GetLeadingTrivia().RemoveUnnecessaryTrivia());
                                context = addAttributeLists(context, rewrittenAttributeArray);
                                // The attributes are now on the context. Continuing skips the
                                // trivia merge below, which would otherwise apply the leading
                                // trivia a second time.
                                continue;
                            }
                        }
                        else
                        {
                            leadingTrivia = this.CommentRewriter.VisitList(syntax.GetLeadingTrivia());
                        }

                        // Trivia that already existed on the context is kept in front of the
                        // copied trivia rather than replaced. With several declaring references,
                        // as with partial members, trivia from each reference is appended in turn.
                        if (!currentLeading.FullSpan.IsEmpty) // initially had trivia
                        {
                            leadingTrivia = currentLeading.AddRange(leadingTrivia);
                        }

                        leadingTrivia = leadingTrivia.RemoveLeadingRegions();
                        leadingTrivia = leadingTrivia.RemoveUnnecessaryTrivia();
                        context = withLeadingTrivia(context, leadingTrivia);
                    }
                }

            }

            return context;
        }
        #endregion // WithDocumentCommentAndAttributes

        #region WithIfDef

        // Impl note: Don't describe the method parameters in the <remarks> since docfx will render duplicates of the comment wrt each parameter (https://github.com/dotnet/docfx/issues/606).

        /// <summary>
        /// Returns a new node based on the given one, but with a preprocessor if/endif enclosing it. If no compilation constant was created based on the symbol, then the node is returned unmodified.
        /// </summary>
        /// <typeparam name="T">The type of the syntax node.</typeparam>
        /// <param name="relatedSymbol">The symbol associated with the generation of this syntax. If, for example, this symbol is identified as part of a Xamarin Android library then the if/endif will be added.</param>
        /// <param name="node">The node to augment with preprocessor code.</param>
        /// <returns>The node with preprocessor code.</returns>
        internal T WithIfDef<T>(ISymbol relatedSymbol, T node)
            where T : SyntaxNode
        {
            // A null or empty constant leaves the node unchanged, as the summary states.
            return GeneratorUtilities.WithIfDef(this.GetIfDef(relatedSymbol), node);
        }
        #endregion // WithIfDef

        /// <summary>
        /// Orders grouped member declarations by name, then by widest accessibility first, then by
        /// the parameter count, parameter names and parameter type text of each item's preferred
        /// member.
        /// </summary>
        private class MemberDeclarationItemComparer : IComparer<MemberDeclarationItem>
        {
            private readonly SyntaxGenerator _generator;
            internal MemberDeclarationItemComparer(SyntaxGenerator generator)
            {
                _generator = generator;
            }

            private Accessibility GetAccessibility(MemberDeclarationItem m)
            {
                Accessibility result = Accessibility.NotApplicable;
                
                foreach (var item in m.Members)
                {
                    var access = _generator.GetAccessibility(item);
                    // Higher Accessibility enum values are more accessible, so this takes the
                    // widest access among the item's members, starting from NotApplicable.
                    if (access > result)
                    {
                        result = access;
                    }
                }

                return result;
            }

            private MemberDeclarationSyntax GetPreferredMember(MemberDeclarationItem m)
            {
                MemberDeclarationSyntax preferred = null;

                foreach (MemberDeclarationSyntax declaration in m.Members)
                {
                    // A member whose name matches the item name, ignoring case, is preferred.
                    // Failing that, the member with the most parameters is used, and ties go to
                    // the earliest one.
                    if (string.Equals(m.Name, _generator.GetName(declaration), StringComparison.CurrentCultureIgnoreCase))
                    {
                        return declaration;
                    }
                }

                int maxParameters = -1;
                foreach (MemberDeclarationSyntax declaration in m.Members)
                {
                    var parameters = _generator.GetParameters(declaration);
                    if (maxParameters < parameters.Count)
                    {
                        preferred = declaration;
                        maxParameters = parameters.Count;
                    }
                }

                // If no members report parameters, preferred stays null and the first member is
                // used.
                return preferred ?? m.Members.First();
            }

            public int Compare(MemberDeclarationItem x, MemberDeclarationItem y)
            {
                // Impl note: Items are sorted by name, then by accessibility (the most accessible first),
                // then by the parameter count, names and types of their preferred members.

                var result = x.Name.CompareTo(y.Name);
                // The same instance compares equal on its name alone, and the deeper comparison is
                // skipped.
                if (result == 0 && x != y)
                {
                    // y is compared to x so that the more accessible item sorts first.
                    result = GetAccessibility(y).CompareTo(GetAccessibility(x));
                    if (result == 0)
                    {
                        var xDeclaration = GetPreferredMember(x);
                        var yDeclaration = GetPreferredMember(y);
                        IReadOnlyList<SyntaxNode> xParameters = _generator.GetParameters(xDeclaration);
                        IReadOnlyList<SyntaxNode> yParameters = _generator.GetParameters(yDeclaration);

                        result = xParameters.Count.CompareTo(yParameters.Count);
                        if (result == 0)
                        {
                            // The parameter counts are equal at this point, so indexing both lists
                            // by p is in range.
                            for (int p = 0; p < xParameters.Count; p++)
                            {
                                SyntaxNode xParameter = xParameters[p];
                                SyntaxNode yParameter = yParameters[p];
                                string xParamName = _generator.GetName(xParameter);
                                string yParamName = _generator.GetName(yParameter);
                                result = xParamName.CompareTo(yParamName);
                                if (result != 0) break;

                                SyntaxNode xParamType = _generator.GetType(xParameter);
                                SyntaxNode yParamType = _generator.GetType(yParameter);
                                result = xParamType.ToFullString().CompareTo(yParamType.ToFullString());
                                if (result != 0) break;
                            }
                        }
                    }
                }

                return result;
            }
        }
    }

}
