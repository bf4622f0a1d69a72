/*
 * Wraps another tokenizer and expands words, multi-word phrases and literals found in a synonym
 * set for the given language into parenthesised OR groups of operator and word tokens. The synonym
 * sets are loaded once from ObjectFactory in the constructor. Tokenize is lazy: the inner
 * tokenizer runs only when the result is enumerated, and its whole output is then held in a list
 * so the loop can look ahead. Tokens that are neither words nor literals pass through unchanged.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Search.Query;

namespace Jallavik.Cms.Search
{
    public class SynonymTokenizer : ITokenizer
    {
        private ITokenizer tokenizer;
        private List<SynonymSet> synonymSets;

        public SynonymTokenizer(ITokenizer tokenizer, int languageId)
        {
            this.tokenizer = tokenizer;
            this.synonymSets = ObjectFactory.GetSynonyms().GetList(languageId);
        }

        public IEnumerable<Token> Tokenize(string text)
        {
            var tokenlist = new List<Token>(tokenizer.Tokenize(text));
            for (var i = 0; i < tokenlist.Count; i++)
            {
                var token = tokenlist[i];
                if (token.Type == Tag.Word)
                {
                    var foundsynonym = false;
                    var phrase = ((Word)token).Lexeme;

                    // A single word found in a set keeps its own token first, then adds each other
                    // term with OR, skipping terms equal to it ignoring case. Example: set {car,
                    // auto, Car} and the word car yield ( car OR auto ).
                    var synonymSet = this.synonymSets.Find(s => s.Contains(phrase));
                    if (synonymSet != null)
                    {
                        foundsynonym = true;

                        yield return new Operator("(");
                        yield return token;
                        foreach (var termData in synonymSet.Terms)
                        {
                            if (termData.Term.ToLower() != phrase.ToLower())
                            {
                                yield return new Operator("OR");
                                yield return new Word(termData.Term);
                            }
                        }

                        yield return new Operator(")");
                    }
                    else
                    {
                        var usedwords = new List<Word>() { (Word)token };

                        var curphrase = ((Word)token).Lexeme;

                        // Otherwise following word tokens are appended with spaces and the phrase
                        // is checked after each added word; the first phrase that matches a set
                        // wins, and any non-word token ends the lookahead.
                        for (var j = i + 1; j < tokenlist.Count; j++)
                        {
                            var t = tokenlist[j] as Word;
                            if (t == null)
                            {
                                break;
                            }

                            usedwords.Add(t);
                            curphrase = curphrase + " " + t.Lexeme;

                            synonymSet = this.synonymSets.Find(s => s.Contains(curphrase));
                            if (synonymSet != null)
                            {
                                // Here the set's terms replace the matched words completely, with
                                // the matched phrase itself emitted as one of the terms.
                                yield return new Operator("(");
                                var first = true;
                                foreach (var termData in synonymSet.Terms)
                                {
                                    if (!first)
                                    {
                                        yield return new Operator("OR");
                                    }

                                    yield return new Word(termData.Term);
                                    first = false;
                                }

                                yield return new Operator(")");

                                // Moving i to j makes the outer loop resume after the last
                                // consumed word. Example: tokens new, york, city with set {new
                                // york, nyc} give ( new york OR nyc ) followed by city.
                                i = j;
                                foundsynonym = true;
                                break;
                            }
                        }
                    }

                    // An unmatched word is emitted alone; the words after it are examined again by
                    // the outer loop.
                    if (!foundsynonym)
                    {
                        yield return token;
                    }
                }
                else if (token.Type == Tag.Literal)
                {
                    // Literals are matched only as a whole phrase, with no lookahead, and expand
                    // the same way as single words.
                    var phrase = ((Literal)token).Phrase;

                    var synonymSet = this.synonymSets.Find(s => s.Contains(phrase));
                    if (synonymSet != null)
                    {
                        yield return new Operator("(");
                        yield return token;
                        foreach (var termData in synonymSet.Terms)
                        {
                            if (termData.Term.ToLower() != phrase.ToLower())
                            {
                                yield return new Operator("OR");
                                yield return new Word(termData.Term);
                            }
                        }

                        yield return new Operator(")");
                    }
                    else
                    {
                        yield return token;
                    }
                }
                else
                {
                    yield return token;
                }
            }
        }
    }
}
