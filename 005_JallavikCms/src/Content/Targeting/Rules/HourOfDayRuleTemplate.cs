/*
 * A targeting rule that compares the current hour with a configured hour through a numeric
 * operator. The operator field is created in the constructor, and the same instance is used in the
 * field set and in Evaluate. The label text and title are looked up once per instance.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using Jallavik.Cms.Common;



namespace Jallavik.Cms.Content.Targeting.Rules
{
    [ExportRuleTemplate(Order=2130)]
    public class HourOfDayRuleTemplate: RuleTemplate
    {
        /// <summary>
        /// The message helper is built from the request in progress on every use, so every label
        /// in this class is in that request's language.
        /// </summary>
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }
        public HourOfDayRuleTemplate(): base("hour")
        {
            // Named operator, which is the key Evaluate reads from rule.Values.
            this._fldOperator = new NumericOperatorField("operator", ekmsg.GetMessage("generic operator"));
        }
        private NumericOperatorField _fldOperator;
        private LocalizableValue _group = new LocalizableValue("date", "Date and Time", "tcrulegroup date");
        /// <summary>
        /// The 0-23 hint matches the range of DateTime.Hour that Evaluate compares against.
        /// </summary>
        private string _text = ekmsg.GetMessage("lbl hourofdayonwebserver") + " {operator} {hour} (0-23)" ;
        private string _title = ekmsg.GetMessage("tcruletitle hourofday");

        public override LocalizableValue Group
        {
            get
            {
                return this._group;
            }
            set
            {
                this._group = value;
            }
        }
        public override bool Evaluate(Rule rule)
        {

            string op = rule.Values["operator"];
            // Convert.ToInt32 turns a null value into 0 and throws on text that is not an integer,
            // and nothing here catches that.
            int hr = Convert.ToInt32(rule.Values["hour"]);
            
            // Uses the hour in UTC. Example: at 14:30 UTC with hour 9, the operator compares 14
            // with 9.
            bool isTrue = this._fldOperator.Evaluate( DateTime.UtcNow.Hour, op, hr);

            return isTrue;
        }
        Dictionary<string, Field> _fields;
        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    this._fields = new Dictionary<string, Field>();
                    this.AddField(this._fldOperator);
                    this.AddNumericField("hour", ekmsg.GetMessage("generic hour"));
                    }
                return this._fields;
            }
        }
        public override string Text
        {
            get
            {

                return _text;
            }
        }

        public override string Title
        {
            get
            {
                return _title;
            }
        }
    }
}
