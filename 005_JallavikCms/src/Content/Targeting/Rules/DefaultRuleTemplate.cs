/*
 * A catch-all targeting rule that matches every request. Evaluate ignores the rule and returns
 * true, and the template offers no editable fields. Its text and title are localized messages,
 * looked up once when an instance is built, in the language of the request in progress at that
 * time.
 */
using System.Collections.Generic;
using System.ComponentModel.Composition;
using Jallavik.Cms.Common;


namespace Jallavik.Cms.Content.Targeting.Rules
{
    [ExportRuleTemplate(Order = 2500)]
    public class DefaultRuleTemplate : RuleTemplate
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }
        public DefaultRuleTemplate():base("default") {}
        private string _text = ekmsg.GetMessage("tcruletext otherwise");
        private string _title = ekmsg.GetMessage("tcruletitle otherwise");


        public override bool Evaluate(Rule rule)
        {
            return true;
        }

        public override Dictionary<string, Field> Fields
        {
            get
            {
                // There are no fields, and a null dictionary is returned here rather than an empty
                // one.
                return null;
            }
        }

        public override string Text
        {
            get
            {
                return this._text;
            }
        }


        public override string Title
        {
            get
            {
                return this._title;
            }
        }
    }
}
