/*
 * Identifies an alias target by a nullable sequence Guid, a nullable step Guid and a property
 * name, with value equality over those three parts so instances can act as dictionary keys. The
 * overridden Equals, the == and != operators and both comparer interfaces all end in the same
 * three-part comparison. The hash code is built from the same parts, so equal instances hash
 * alike. GetAlias looks the instance up in a shared dictionary, which finds an entry only through
 * that value equality.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml.Serialization;



    namespace AgilityFramework
    {
        public class AliasId : IEquatable<AliasId>, IEqualityComparer<AliasId>, IEqualityComparer
        {

            /// <summary>
            /// Only the four-argument constructor sets this. It takes no part in equality or
            /// hashing, so two instances that differ only here compare equal.
            /// </summary>
            public string getAlias; 

            /// <summary>
            /// Gives XmlSerializer the parameterless constructor it requires, and leaves all three
            /// key parts null.
            /// </summary>
            public AliasId() : this(null)
            {
            }

            public AliasId(Guid? sequenceGuid) : this(sequenceGuid, null)
            {
            }

            public AliasId(Guid? sequenceGuid, Guid? stepGuid) : this(sequenceGuid, stepGuid, null)
            {
            }

            public AliasId(Guid? sequenceGuid, Guid? stepGuid, string propertyName)
            {
                SequenceGuid = sequenceGuid;
                StepGuid = stepGuid;
                PropertyName = propertyName;
            }

            public AliasId(Guid? sequenceGuid, Guid? stepGuid, string propertyName, string getAlias)
            {
                SequenceGuid = sequenceGuid;
                StepGuid = stepGuid;
                PropertyName = propertyName;
                this.getAlias = getAlias;
            }

            public Guid? SequenceGuid { get; set; }

            public Guid? StepGuid { get; set; }

            public string PropertyName { get; set; }

        /// <summary>
        /// Excluded from XML serialization. Returns null when the shared dictionary holds no key
        /// equal to this instance.
        /// </summary>
        [XmlIgnore]
        public string GetAlias
        {
            get{
                return  AliasDictionairy.GetAliasIdToAliasDictionaryInstance.TryGetValue(this, out string value)
                            ? value
                            : null;
            }
        }

        public override bool Equals(object obj)
            {
                if (obj == null)
                    return false;

                var other = obj as AliasId;

                if (other == null)
                    return false;

                else
                    return Equals(other);
            }

            public override int GetHashCode()
            {
                {
                    // An empty nullable Guid hashes to 0 and a null name adds 0, so an all-null id
                    // hashes to 0.
                    var hashCode = this.SequenceGuid.GetHashCode() ^
                                    this.StepGuid.GetHashCode() ^
                                    (this.PropertyName?.GetHashCode() ?? 0);

                    return hashCode.GetHashCode();
                }
            }

            public bool Equals(AliasId other)
            {
                // The cast makes this a plain reference check rather than a call to the overloaded
                // operator.
                if ((object)other == null)
                    return false;

                // Two empty Guids match each other. Names are compared ordinally and
                // case-sensitively.
                return SequenceGuid == other.SequenceGuid && StepGuid == other.StepGuid && PropertyName == other.PropertyName;
            }

            public bool Equals(AliasId x, AliasId y)
            {
                return x.Equals(y);
            }

            public int GetHashCode(AliasId obj)
            {
                return obj.GetHashCode();
            }

            public bool Equals(object x, object y)
            {
                // Here == compares object references, and any other pair falls through to x's own
                // virtual Equals.
                if (x == y)
                    return true;

                else if (x == null || y == null)
                    return false;

                else
                    return x.Equals(y);
            }

            public int GetHashCode(object obj)
            {
                AliasId asAliasId = obj as AliasId;
                // Objects that are not an AliasId fall back to their own hash.
                if (asAliasId == null)
                    return obj.GetHashCode();
                else
                    return asAliasId.GetHashCode();
            }

            /// <summary>
            /// The operator uses ReferenceEquals and object casts for its null checks, so it never
            /// calls itself.
            /// </summary>
            public static bool operator ==(AliasId a, AliasId b)
            {
                // If both are null, or both are same instance, return true.
                if (object.ReferenceEquals(a, b))
                {
                    return true;
                }

                // If one is null, but not both, return false.
                if (((object)a == null) || ((object)b == null))
                {
                    return false;
                }

                // Return true if the fields match:
                return a.Equals(b);
            }

            public static bool operator !=(AliasId a, AliasId b)
            {
                return !(a == b);
            }


        }
    
}
