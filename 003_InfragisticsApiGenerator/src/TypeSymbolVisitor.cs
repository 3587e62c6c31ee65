/*
 * Collects the member declarations of one type into the TypeDefinition it was given. Each visited
 * event, field or method is first checked against the generator's filter. An item is then built
 * through the shared TypeBuilder and appended to the matching collection, tagged with any
 * conditional-compilation symbol the generator supplies. Failures are caught per member and
 * reported through the generator's error log, so one faulty member does not stop the rest. The
 * builder and definition are fixed at construction and shared by all visits.
 */
using System;
using System.Collections.Generic;
using Microsoft.CodeAnalysis;

namespace Infragistics.ApiGenerator
{
    class TypeSymbolVisitor : SymbolVisitor
    {
      protected readonly TypeBuilder Builder;
      protected readonly TypeDefinition TypeDefinition;

      internal TypeSymbolVisitor(TypeBuilder builder, TypeDefinition typeDefinition)
        : base()
      {
          this.Builder = builder;
          this.TypeDefinition = typeDefinition;
      }

      public override void VisitEvent(IEventSymbol symbol)
      {
          // Members the generator's filter rejects are skipped without any item being built.
          if (Builder.Generator.ShouldIncludeMember(symbol))
          {
              this.LogVisitSymbol(symbol);

              try
              {
                  MemberDeclarationItem evnt = this.Builder.CreateEventItem(symbol);
                  if (evnt != null)
                  {
                      this.AddMember( evnt, TypeDefinition.Events, symbol );
                  }
              }
              catch (Exception ex)
              {
                  // The error is logged against this symbol and visiting continues with the next
                  // member.
                  this.LogErrorDuringSymbolVisit(symbol, ex);
              }
          }
      }

      public override void VisitField(IFieldSymbol symbol)
      {
          if (Builder.Generator.ShouldIncludeMember(symbol))
          {
              this.LogVisitSymbol(symbol);

              try
              {
                  bool isConstant;
                  MemberDeclarationItem field = this.Builder.CreateFieldItem(symbol, out isConstant);
                  if (field != null)
                  {
                      // Constants are stored with the properties rather than the fields; other
                      // fields go to Fields.
                      this.AddMember(field, isConstant ? TypeDefinition.Properties : TypeDefinition.Fields, symbol);
                  }
              }
              catch (Exception ex)
              {
                  this.LogErrorDuringSymbolVisit( symbol, ex );
              }
          }
      }

      public override void VisitMethod(IMethodSymbol symbol)
      {
          if (Builder.Generator.ShouldIncludeMember(symbol))
          {
              this.LogVisitSymbol(symbol);

              try
              {
                  // Method kinds not listed here, such as property accessors or destructors,
                  // produce no item.
                  switch (symbol.MethodKind)
                  {
                      case MethodKind.Ordinary:
                      case MethodKind.ExplicitInterfaceImplementation:
                          MemberDeclarationItem method = this.Builder.CreateMethodItem(symbol);
                          if (method != null)
                              this.AddMember(method, TypeDefinition.Methods, symbol);
                          break;
                      case MethodKind.Conversion:
                      case MethodKind.UserDefinedOperator:
                          MemberDeclarationItem op = this.Builder.CreateOperatorItem(symbol);
                          if (op != null)
                              this.AddMember(op, TypeDefinition.Operators, symbol);
                          break;
                      case MethodKind.Constructor:
                          MemberDeclarationItem ctor = this.Builder.CreateConstructor(symbol);
                          if (ctor != null)
                              this.AddMember(ctor, TypeDefinition.Constructors, symbol);
                          break;
                  }
              }
              catch (Exception ex)
              {
                  this.LogErrorDuringSymbolVisit(symbol, ex);
              }
          }

          // This base call runs for every method, whether it was included or not.
          base.VisitMethod(symbol);
      }

      private void AddMember(MemberDeclarationItem item, IList<MemberDeclarationItem> targetCollection, ISymbol relatedSymbol)
      {
          // A null result means no conditional symbol applies. Otherwise the item is swapped for
          // the one WithIfDef returns before it is stored.
          string ifDef = Builder.Generator.GetIfDef(relatedSymbol);
          if (null != ifDef)
              item = item.WithIfDef(ifDef);

          targetCollection.Add(item);
      }

      private void LogErrorDuringSymbolVisit(ISymbol symbol, Exception ex)
      {
          // The message carries only the symbol's simple name and the exception message, not its
          // stack trace.
          string message = string.Format("Error occurred while processing symbol '{0}'. Exception: {1}", symbol.Name, ex.Message);
          this.Builder.Generator.LogError(symbol, message);
      }

      private void LogVisitSymbol(ISymbol symbol)
      {
      }
    }
}
