/*
 * Turns query text into an expression tree in three stages. A tokenizer splits the text into
 * tokens, a parser builds a parse tree from them, and a translator converts that tree into
 * Expression nodes.
 */
namespace Jallavik.Cms.Search
{
    using System.Collections.Generic;

    using Jallavik.Cms.Search.Expressions;
    using Jallavik.Cms.Search.Query;

    /// <summary>
    /// Compiles a text-based query into an expression tree.
    /// </summary>
    public class QueryCompiler
    {
        public Expression Compile(string queryText, bool implicitAnd = true)
        {
            return this.Compile(queryText, 0, implicitAnd);
        }

        public Expression Compile(string queryText, int synonymLanguage, bool implicitAnd = true)
        {
            ITokenizer tokenizer;
            // A positive language number wraps the plain tokenizer in a synonym tokenizer. Zero,
            // which the first overload passes, or a negative value skips synonyms.
            if (synonymLanguage > 0)
            {
                tokenizer = new SynonymTokenizer(new QueryTokenizer(), synonymLanguage);
            }
            else
            {
                tokenizer = new QueryTokenizer();
            }

            // The parser and the translator get the same implicitAnd flag.
            IParser parser = new QueryParser(implicitAnd);
            ITranslator translator = new QueryTranslator(implicitAnd);

            IEnumerable<Token> tokens = tokenizer.Tokenize(queryText);
            ParseTree tree = parser.Parse(tokens);

            return translator.Translate(tree);
        }
    }
}
