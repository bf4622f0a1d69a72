/*
 * Holds a contract's numeric ID and name as a serializable record. The default constructor leaves
 * the ID at 0 and the name empty, and the name-only constructor goes through InitVariables with an
 * ID of 0.
 */
namespace Jallavik.Cms.Commerce
{
    using System;

    [Serializable]
    public class ContractData
    {
        private long _contractId;
        private string _contractName = string.Empty;

         public ContractData()
        {
        }

        public ContractData(string contractName)
        {
            this.InitVariables(0L, contractName);
        }

        private void InitVariables(long contractId, string contractName)
        {
            this._contractId = contractId;
            this._contractName = contractName;
        }

        public long Id
        {
            get { return this._contractId; }
            set { this._contractId = value; }
        }

        public string Name
        {
            get { return this._contractName; }
            set { this._contractName = value; }
        }
    }
}
