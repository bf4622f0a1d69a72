namespace Jallavik.Cms.Interfaces.Analytics.Provider
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// A reporting dimension, named as the analytics provider names it in a query. It converts to
    /// and from that name; two dimensions are equal when their names are. A provider returns a
    /// dimension with no name for one it does not offer.
    /// </summary>
    [Serializable]
    [DataContract]
    public struct Dimension : IEquatable<Dimension>
    {
        [DataMember]
        private string name;

        public Dimension(string name)
        {
            this.name = name;
        }

        /// <summary>The provider's name of the dimension; null when the provider does not offer it.</summary>
        public string Name
        {
            get { return this.name; }
        }

        public static implicit operator Dimension(string name)
        {
            return new Dimension(name);
        }

        public static implicit operator string(Dimension dimension)
        {
            return dimension.name;
        }

        public static bool operator ==(Dimension left, Dimension right)
        {
            return left.Equals(right);
        }

        public static bool operator !=(Dimension left, Dimension right)
        {
            return !left.Equals(right);
        }

        public bool Equals(Dimension other)
        {
            return string.Equals(this.name, other.name, StringComparison.Ordinal);
        }

        public override bool Equals(object obj)
        {
            return obj is Dimension && this.Equals((Dimension)obj);
        }

        public override int GetHashCode()
        {
            return this.name == null ? 0 : this.name.GetHashCode();
        }

        public override string ToString()
        {
            return this.name;
        }
    }

    /// <summary>
    /// A reporting metric (a measured value), named as the analytics provider names it in a query.
    /// It converts to and from that name; two metrics are equal when their names are. A provider
    /// returns a metric with no name for one it does not offer.
    /// </summary>
    [Serializable]
    [DataContract]
    public struct Metric : IEquatable<Metric>
    {
        [DataMember]
        private string name;

        public Metric(string name)
        {
            this.name = name;
        }

        /// <summary>The provider's name of the metric; null when the provider does not offer it.</summary>
        public string Name
        {
            get { return this.name; }
        }

        public static implicit operator Metric(string name)
        {
            return new Metric(name);
        }

        public static implicit operator string(Metric metric)
        {
            return metric.name;
        }

        public static bool operator ==(Metric left, Metric right)
        {
            return left.Equals(right);
        }

        public static bool operator !=(Metric left, Metric right)
        {
            return !left.Equals(right);
        }

        public bool Equals(Metric other)
        {
            return string.Equals(this.name, other.name, StringComparison.Ordinal);
        }

        public override bool Equals(object obj)
        {
            return obj is Metric && this.Equals((Metric)obj);
        }

        public override int GetHashCode()
        {
            return this.name == null ? 0 : this.name.GetHashCode();
        }

        public override string ToString()
        {
            return this.name;
        }
    }
}
