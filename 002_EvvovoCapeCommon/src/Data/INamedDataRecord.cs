namespace Evvovo.Cape.Common.Data
{
    using System;

    /// <summary>
    /// A record whose fields are read by their names; the typed Get methods convert the value.
    /// </summary>
    public interface INamedDataRecord
    {
        object this[string name] { get; }

        bool GetBoolean(string name);
        byte GetByte(string name);
        char GetChar(string name);
        DateTime GetDateTime(string name);
        decimal GetDecimal(string name);
        double GetDouble(string name);
        float GetFloat(string name);
        short GetInt16(string name);
        int GetInt32(string name);
        long GetInt64(string name);
        string GetString(string name);
        object GetValue(string name);
    } // interface INamedDataRecord
} // namespace Evvovo.Cape.Common.Data
