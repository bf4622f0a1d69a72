/*
 * Parses a token stream into a ParseTree by recursive descent over one shared enumerator, which
 * each method advances as it consumes tokens. Stmt splits on OR and OrStmt on AND, so AND binds
 * tighter; an empty-named node marks where a list ends. ImplicitAnd decides how two terms with no
 * operator between them are joined. With it true, a b OR c parses as (a AND b) OR c; with it
 * false, the same input gives a OR b OR c.
 */
namespace Jallavik.Cms.Search.Query
{
    using System.Collections.Generic;
    using System.Linq;

    internal class QueryParser : IParser
    {
        /// <summary>
        /// Lists the comparison operators accepted after a term. They are matched as whole operator
        /// values, so &gt;= is its own entry.
        /// </summary>
        private readonly string[] operators = { ":", ">", "<", ">=", "<=", "=" };

        private IEnumerator<Token> tokens;

        public QueryParser(bool implicitAnd = true)
        {
            this.ImplicitAnd = implicitAnd;
        }

        private bool ImplicitAnd { get; set; }

        public ParseTree Parse(IEnumerable<Token> tokens)
        {
            this.tokens = tokens.GetEnumerator();
            this.tokens.MoveNext();

            return this.Stmt();
        }

        private ParseTree Stmt()
        {
            return new ParseTree("Stmt") { Children = { this.OrStmt(), this.StmtP() } };
        }

        private ParseTree StmtP()
        {
            var root = new ParseTree("StmtP");
            if (this.tokens.Current.Type == Tag.Operator && ((Operator)this.tokens.Current).Value == "OR")
            {
                this.tokens.MoveNext();

                root.Children.Add(new ParseTree("OR"));
                root.Children.Add(this.OrStmt());
                root.Children.Add(this.StmtP());
            }
            else if (this.ImplicitAnd || this.tokens.Current.Type == Tag.EOF || (this.tokens.Current.Type == Tag.Operator && (((Operator)this.tokens.Current).Value == "AND" || ((Operator)this.tokens.Current).Value == ")")))
            {
                // Stops here with an empty node at end of input, before AND or ), and always when
                // ImplicitAnd is true, because OrStmtP has then already joined adjacent terms.
                root.Children.Add(new ParseTree(string.Empty));
            }
            else
            {
                // With ImplicitAnd false, a term that follows without an operator is parsed as
                // another OR branch.
                root.Children.Add(this.OrStmt());
                root.Children.Add(this.StmtP());
            }

            return root;
        }

        private ParseTree OrStmt()
        {
            return new ParseTree("OrStmt") { Children = { this.AndStmt(), this.OrStmtP() } };
        }

        private ParseTree OrStmtP()
        {
            var root = new ParseTree("OrStmtP");
            if (this.tokens.Current.Type == Tag.Operator && ((Operator)this.tokens.Current).Value == "AND")
            {
                this.tokens.MoveNext();

                root.Children.Add(new ParseTree("AND"));
                root.Children.Add(this.AndStmt());
                root.Children.Add(this.OrStmtP());
            }
            else if (!this.ImplicitAnd || this.tokens.Current.Type == Tag.EOF || (this.tokens.Current.Type == Tag.Operator && (((Operator)this.tokens.Current).Value == "OR" || ((Operator)this.tokens.Current).Value == ")")))
            {
                // Stops with an empty node at end of input, before OR or ), and always when
                // ImplicitAnd is false.
                root.Children.Add(new ParseTree(string.Empty));
            }
            else
            {
                // With ImplicitAnd true, a term that follows without an operator is joined as
                // another AND operand.
                root.Children.Add(this.AndStmt());
                root.Children.Add(this.OrStmtP());
            }

            return root;
        }

        private ParseTree AndStmt()
        {
            var root = new ParseTree("AndStmt");

            if (this.tokens.Current.Type == Tag.Operator)
            {
                string op = ((Operator)this.tokens.Current).Value;

                // The operator is consumed before the switch, so any other operator leaves this
                // node without children.
                this.tokens.MoveNext();

                switch (op)
                {
                    case "(":
                        root.Children.Add(new ParseTree("("));
                        root.Children.Add(this.Stmt());
                        // Steps over the token that ends the inner statement, which is expected to
                        // be the closing parenthesis.
                        this.tokens.MoveNext();
                        root.Children.Add(new ParseTree(")"));
                        break;
                    case "+":
                        root.Children.Add(new ParseTree("+"));
                        root.Children.Add(this.AndStmt());
                        break;
                    case "-":
                        root.Children.Add(new ParseTree("-"));
                        root.Children.Add(this.AndStmt());
                        break;
                }
            }
            else if (this.tokens.Current.Type == Tag.String || this.tokens.Current.Type == Tag.QuotedString)
            {
                // The term's text becomes a node, and PropStmt then looks for a comparison after
                // it, as in author:smith.
                root.Children.Add(new ParseTree(this.tokens.Current.ToString()));
                this.tokens.MoveNext();
                root.Children.Add(this.PropStmt());
            }

            if (this.tokens.Current.Type == Tag.Operator && ((Operator)this.tokens.Current).Value == "^")
            {
                // A ^ after the term wraps the node built so far in a BoostStmt, with the next
                // token as the boost value.
                var temp = new ParseTree("BoostStmt") { Children = { root } };
                this.tokens.MoveNext();
                temp.Children.Add(new ParseTree(this.tokens.Current.ToString()));
                this.tokens.MoveNext();
                root = temp;
            }

            return root;
        }

        private ParseTree PropStmt()
        {
            var root = new ParseTree("PropStmt");

            if (this.tokens.Current.Type == Tag.Operator && this.operators.Contains(((Operator)this.tokens.Current).Value))
            {
                root.Children.Add(new ParseTree(((Operator)(this.tokens.Current)).Value));
                this.tokens.MoveNext();
                root.Children.Add(new ParseTree(this.tokens.Current.ToString()));
                this.tokens.MoveNext();
            }
            else
            {
                root.Children.Add(new ParseTree(string.Empty));
            }
            
            return root;
        }
    }
}
