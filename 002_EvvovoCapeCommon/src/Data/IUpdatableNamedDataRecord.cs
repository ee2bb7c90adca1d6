/*
 * Extends the named record contract with write access. A field is addressed by its name string and
 * set through the object indexer or through a setter typed per value, and a Save operation is also
 * declared.
 */
namespace Evvovo.Cape.Common.Data
{
    using System;

    public interface IUpdatableNamedDataRecord: INamedDataRecord
    {
        #region Indexers

        object this[string name] { get; set; }

        #endregion Indexers

        #region Methods

        /// <summary>
        /// One setter per primitive type lets callers assign a typed value directly, where SetValue
        /// and the indexer take an object.
        /// </summary>
        void SetBoolean(string name, bool value);
        void SetByte(string name, byte value);
        void SetChar(string name, char value);
        void SetDateTime(string name, DateTime value);
        void SetDecimal(string name, decimal value);
        void SetDouble(string name, double value);
        void SetFloat(string name, float value);
        void SetInt16(string name, short value);
        void SetInt32(string name, int value);
        void SetInt64(string name, long value);
        void SetString(string name, string value);
        void SetValue(string name, object value);
        void Save();

        #endregion Methods
    } // interface IUpdatableNamedDataRecord
} // namespace Evvovo.Cape.Common.Data
