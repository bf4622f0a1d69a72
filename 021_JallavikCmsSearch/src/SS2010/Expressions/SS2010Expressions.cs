namespace Jallavik.Cms.Search.SS2010.Expressions
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// The FROM expression for SS2010.  This expression
    /// encapsulates the WHERE part of the query.
    /// </summary>
    internal class FromExpression : Expression
    {
        #region Fields

        /// <summary>
        /// The WHERE expression that this FROM expression
        /// encapsulates.
        /// </summary>
        public WhereExpression WhereExpression { get; set; }
        #endregion // Fields

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the 
        /// FromExpression class.
        /// </summary>
        public FromExpression()
        {
            // A new FROM has no WHERE until the property is set.
            this.WhereExpression = null;
        }
        #endregion // Constructor

        #region Accept

        /// <summary>
        /// Invokes this visitor's behavior against an
        /// abstract expression type.
        /// </summary>
        /// <param name="visitor">
        /// The visitor to use during the invocation
        /// of this method.
        /// </param>
        public override void Accept(ExpressionVisitor visitor)
        {
            // Overloads are chosen by the visitor's compile-time type. Called through an
            // ExpressionVisitor reference this always throws, and only a reference typed as
            // SS2010ExpressionVisitor reaches the working overload.
            throw new NotImplementedException("This expression is not implemented for your visitor.");
        }

        /// <summary>
        /// Invokes this visitor's behavior against a
        /// SS2010 expression type.
        /// </summary>
        /// <param name="visitor">
        /// The visitor to use during the invocation
        /// of this method.
        /// </param>
        public void Accept(SS2010ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }
        #endregion // Accept
    }

    /// <summary>
    /// The inflectional string value expression for
    /// SS2010 queries.
    /// </summary>
    public class InflectionalStringValueExpression : ValueExpression<string>
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the 
        /// InflectionalStringValueExpression class.
        /// </summary>
        /// <param name="value">The value to use.</param>
        public InflectionalStringValueExpression(string value)
        {
            // The value is stored as given; null is not rejected.
            this.Value = value;
        }
        #endregion // Constructor

        #region Accept
        /// <summary>
        /// Invokes this visitor's behavior against an
        /// abstract expression type.
        /// </summary>
        /// <param name="visitor">
        /// The visitor to use during the invocation
        /// of this method.
        /// </param>
        public override void Accept(ExpressionVisitor visitor)
        {
            // Unlike FROM, ORDER BY and WHERE, this node checks the visitor's runtime type. It
            // therefore works through either reference type, but throws for any visitor that is
            // not an SS2010ExpressionVisitor.
            SS2010ExpressionVisitor ss2010Visitor = visitor as  SS2010ExpressionVisitor;
            if (ss2010Visitor == null)
            {
                throw new NotImplementedException("This expression is not implemented for your visitor.");
            }

            ss2010Visitor.Visit(this);
        }
        #endregion // Accept
    }

    /// <summary>
    /// The ORDER BY expression for SS2010.  This expression
    /// encapsulates the order that results will be returned
    /// in.
    /// </summary>
    internal class OrderByExpression : Expression
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the 
        /// OrderByExpression class.
        /// </summary>
        /// <param name="orders">The order by expressions.</param>
        public OrderByExpression(List<OrderData> orders)
        {
            // Only the constructor rejects null; the Orders setter accepts any value. An empty
            // list is allowed.
            if (orders == null)
            {
                throw new ArgumentNullException("orders");
            }

            // The caller's list is stored, not copied, so later changes to it show up here.
            this.Orders = orders;
        }
        #endregion // Constructor

        #region Properties

        /// <summary>
        /// Gets or sets the list of ORDER BY expressions.
        /// </summary>
        public List<OrderData> Orders { get; set; }
        #endregion // Properties

        #region Accept
        /// <summary>
        /// Invokes this visitor's behavior against an
        /// abstract expression type.
        /// </summary>
        /// <param name="visitor">
        /// The visitor to use during the invocation
        /// of this method.
        /// </param>
        public override void Accept(ExpressionVisitor visitor)
        {
            // Throws for the same compile-time overload reason as FromExpression.
            throw new NotImplementedException("This expression is not implemented for your visitor.");
        }

        /// <summary>
        /// Invokes this visitor's behavior against an
        /// SS2010 expression type.
        /// </summary>
        /// <param name="visitor">
        /// The visitor to use during the invocation
        /// of this method.
        /// </param>
        public void Accept(SS2010ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }
        #endregion // Accept
    }

    /// <summary>
    /// The thesaurus string value expression for
    /// SS2010 queries.
    /// </summary>
    public class ThesaurusStringValueExpression : ValueExpression<string>
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the 
        /// ThesaurusStringValueExpression class.
        /// </summary>
        /// <param name="value">The value to use.</param>
        public ThesaurusStringValueExpression(string value)
        {
            // The value is stored as given; null is not rejected.
            this.Value = value;
        }
        #endregion // Constructor

        #region Accept
        /// <summary>
        /// Invokes this visitor's behavior against an
        /// abstract expression type.
        /// </summary>
        /// <param name="visitor">
        /// The visitor to use during the invocation
        /// of this method.
        /// </param>
        public override void Accept(ExpressionVisitor visitor)
        {
            // Same runtime check as the inflectional value: only an SS2010ExpressionVisitor can
            // visit this node.
            SS2010ExpressionVisitor ss2010Visitor = visitor as  SS2010ExpressionVisitor;
            if (ss2010Visitor == null)
            {
                throw new NotImplementedException("This expression is not implemented for your visitor.");
            }

            ss2010Visitor.Visit(this);
        }
        #endregion // Accept
    }

    /// <summary>
    /// The WHERE expression for SS2010.  This expression
    /// encapsulates the tree that comprises the WHERE expression.
    /// </summary>
    internal class WhereExpression : Expression
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the 
        /// WhereExpression class.
        /// </summary>
        /// <param name="tree">A where expression tree.</param>
        public WhereExpression(Expression tree)
        {
            // The tree is stored without a null check.
            this.Tree = tree;
        }
        #endregion // Constructor

        #region Properties

        /// <summary>
        /// Gets or sets the expression tree.
        /// </summary>
        public Expression Tree { get; set; }
        #endregion // Properties

        #region Accept
        /// <summary>
        /// Invokes this visitor's behavior against an
        /// abstract expression type.
        /// </summary>
        /// <param name="visitor">
        /// The visitor to use during the invocation
        /// of this method.
        /// </param>
        public override void Accept(ExpressionVisitor visitor)
        {
            // Same as the other SS2010 clause nodes: only the SS2010ExpressionVisitor overload
            // does any work.
            throw new NotImplementedException("This expression is not implemented for your visitor.");
        }

        /// <summary>
        /// Invokes this visitor's behavior against an
        /// SS2010 expression type.
        /// </summary>
        /// <param name="visitor">
        /// The visitor to use during the invocation
        /// of this method.
        /// </param>
        public void Accept(SS2010ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }
        #endregion // Accept
    }
}
