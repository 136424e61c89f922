namespace Localization
{
    using System.Runtime.InteropServices;
    using System.Text;

    /// <summary>
    /// Описывает INI файл.
    /// </summary>
    public class IniFile
    {
        private string m_fileName;
        /// <summary>
        /// Upper bound of the buffer size, in bytes, used for every read from the file.
        /// </summary>
        private int m_bufLen = 4096;

        /// <summary>
        /// Инициализирует новый экземпляр класса INIFile
        /// </summary>
        /// <param name="path">Путь к файлу</param>
        public IniFile(string path)
        {
            this.m_fileName = path;
        }

        /// <summary>
        /// Gets or sets путь к INI файлу
        /// </summary>
        public string FileName
        {
            get
            {
                return this.m_fileName;
            }

            set
            {
                this.m_fileName = value;
            }
        }

        /// <summary>
        /// Gets or sets размер буфера, используемого при получении 
        /// информации из INI файла.
        /// Максимальный размер - 32767.
        /// </summary>
        public int BufferLength
        {
            get
            {
                return this.m_bufLen;
            }

            set
            {
                // Larger values are clamped to 32767, not rejected, so the setter never throws for
                // an oversized value.
                if (value > 32767)
                {
                    this.m_bufLen = 32767;
                }
                else
                {
                    this.m_bufLen = value;
                }
            }
        }

         /// <summary>
        /// Читает string из INI файла
        /// </summary>
        /// <param name="section">Секция</param> 
        /// <param name="key">Ключ</param> 
        /// <param name="defValue">The def value.</param>
        /// <returns>Возвращает string</returns>
        public string ReadString(string section, string key, string defValue)
        {
            return this.InternalGetString(section, key, defValue);
        }

        /// <summary>
        /// Читает целое число из INI файла
        /// </summary>
        /// <param name="section">Секция</param>
        /// <param name="key">Ключ</param>
        /// <param name="defValue">Значение по умолчанию</param> 
        /// <returns>Возвращает целое число</returns>
        public int ReadInteger(string section, string key, int defValue)
        {
            int result = defValue;
            // An empty default is passed so that a missing key can be told apart from a present
            // one and defValue is used only then.
            string str = this.InternalGetString(section, key, string.Empty);
            if (!string.IsNullOrEmpty(str))
            {
                // TryParse writes 0 into result when parsing fails, so defValue is put back for
                // text that is not a number.
                if (!int.TryParse(str, out result)) result = defValue;
            }

            return result;
        }

        /// <summary>
        /// Читает булевое значение из INI файла
        /// </summary>
        /// <param name="section">Секция</param>
        /// <param name="key">Ключ</param>
        /// <param name="defValue">Значение по умолчанию</param>
        /// <returns>Возвращает булевое значение</returns>
        public bool ReadBoolean(string section, string key, bool defValue)
        {
            bool result = defValue;
            string str = this.InternalGetString(section, key, string.Empty);
            if (!string.IsNullOrEmpty(str))
            {
                // As with ReadInteger, text that is not "True" or "False" in any letter case gives
                // defValue.
                if (!bool.TryParse(str, out result)) result = defValue;
            }

            return result;
        }

          /// <summary>
        /// Получает string из INI файла
        /// </summary>
        /// <param name="section">Секция</param>
        /// <param name="key">Ключ</param>
        /// <returns>Возвращает значение key в текущей секции</returns>
        public string ReadString(string section, string key)
        {
            return this.InternalGetString(section, key, string.Empty);
        }

        /// <summary>
        /// Записывает string в INI файл
        /// </summary>
        /// <param name="section">Секция</param>
        /// <param name="key">Ключ</param>
        /// <param name="val">Значение</param>
        public void WriteString(string section, string key, string val)
        {
            // The return value of the call is ignored, so a failed write is not reported to the
            // caller.
            WritePrivateProfileString(section, key, val, this.m_fileName);
        }

        /// <summary>
        /// Удаляет из INI файла ключ
        /// </summary>
        /// <param name="section">Секция</param>
        /// <param name="key">Имя удаляемого ключа</param>
        public void RemoveValue(string section, string key)
        {
            // A null value makes WritePrivateProfileString delete the key instead of writing an
            // empty string.
            WritePrivateProfileString(section, key, null, this.m_fileName);
        }

        /// <summary>
        /// Возвращает имена записей (ключи). 
        /// </summary>
        /// <param name="section">Секция</param>
        /// <returns>Возвращает имена записей</returns>
        public string[] GetValueNames(string section)
        {
            string[] result = new string[0];

            // A null key asks GetPrivateProfileString for every key name in the section, packed as
            // null-separated strings into the same buffer.
            string buffer = this.InternalGetString(section, null, null);

            // Если буфер не пустой
            if (buffer != null && buffer.Length > 0)
            {
                // Each key name becomes one array element; for example "a\0b" gives { "a", "b" }.
                // Names that do not fit in BufferLength are cut off.
                result = buffer.Split(new char[] { '\0' });
            }

            return result;
        }

        /// <summary>
        /// Возвращает имена секций. 
        /// </summary>
        /// <returns>Возвращает множество доступных имен секций.</returns>
        public string[] GetSectionNames()
        {
            string[] result = new string[0];
            byte[] buffer = new byte[this.m_bufLen];
            // The names come back as a list of null-terminated strings, and the returned count
            // leaves out the final terminator.
            int bufLen = GetPrivateProfileSectionNames(buffer, this.m_bufLen, this.m_fileName);

            if (bufLen > 0)
            {
                // Trailing nulls are trimmed first so Split does not add an empty last name.
                string temp = Encoding.Default.GetString(buffer, 0, bufLen).TrimEnd(new char[] { '\0' });
                result = temp.Split(new char[] { '\0' });
            }

            return result;
        }

        /// <summary>
        /// Удаляет из INI файла секцию
        /// </summary>
        /// <param name="section">Имя удаляемой секции</param>
        public void RemoveSection(string section)
        {
            // A null key deletes the whole section together with all of its keys.
            WritePrivateProfileString(section, null, null, this.m_fileName);
        }

        /// <summary>
        /// Записывает соответствующее значение
        /// </summary>
        /// <param name="section">Секция</param>
        /// <param name="key">Ключ</param>
        /// <param name="val">Записываемое имя</param>
        /// <returns>Возвращает ненулевое значение в случае успешной записи либо 0 в случае ошибки</returns>
        [DllImport("kernel32", SetLastError = true)]
        private static extern int WritePrivateProfileString(string section, string key, string val, string file);

        /// <summary>
        /// Записывает строковое значение
        /// </summary>
        /// <param name="section">Секция</param>
        /// <param name="key">Ключ</param>
        /// <param name="val">Записываемое имя</param>
        /// <param name="len">Длина записи</param>
        /// <returns>Возвращает ненулевое значение в случае успешной записи либо 0 в случае ошибки</returns>
        [DllImport("kernel32", SetLastError = true)]
        private static extern int WritePrivateProfileStruct(string section, string key, string val, int len, string file);

        /// <summary>
        /// Возвращает string
        /// </summary>
        /// <param name="section">Секция</param>
        /// <param name="key">Ключ</param>
        /// <param name="defVal">Значение по умолчанию</param>
        /// <param name="result">Содержимое секции</param>
        /// <param name="len">Размер буфера</param>
        /// <returns>Возвращает количество скопированных в буфер символов</returns>
        [DllImport("kernel32", SetLastError = true)]
        private static extern int GetPrivateProfileString(string section, string key, string defVal, byte[] result, int len, string file);

        /// <summary>
        /// Возвращает строку определённого размера
        /// </summary>
        /// <param name="section">Секция</param>
        /// <param name="key">Ключ</param>
        /// <param name="result">Возвращаемая структура</param>
        /// <param name="len">Размер структуры</param>
        /// <returns>Возвращает ненулевое значение в случае успешного чтения либо 0 в случае ошибки</returns>
        [DllImport("kernel32", SetLastError = true)]
        private static extern int GetPrivateProfileStruct(string section, string key, byte[] result, int len, string file);

        /// <summary>
        /// Возвращает значения ключей секций
        /// </summary>
        /// <param name="section">Секция</param>
        /// <param name="result">Ключи секции</param>
        /// <param name="len">Размер буфера</param>
        /// <returns>Количество скопированных в буфер символов</returns>
        [DllImport("kernel32", SetLastError = true)]
        private static extern int GetPrivateProfileSection(string section, byte[] result, int len, string file);

        /// <summary>
        /// Возвращает имена секций
        /// </summary>
        /// <param name="result">Имена секций</param>
        /// <param name="len">Размер буфера</param>
        /// <param name="file">Полное имя файла с конфигурацией.</param>
        /// <returns>Количество скопированных в буфер символов</returns>
        [DllImport("kernel32", SetLastError = true)]
        private static extern int GetPrivateProfileSectionNames(byte[] result, int len, string file);

        /// <summary>
        /// Читает string из INI файла
        /// </summary>
        /// <param name="section">Секция</param>
        /// <param name="key">Ключ</param>
        /// <param name="defValue">Значение по умолчанию</param>
        /// <returns>Возвращает string</returns>
        private string InternalGetString(string section, string key, string defValue)
        {
            string result = defValue;
            // A new buffer of BufferLength bytes is allocated on every read; longer values come
            // back cut off.
            byte[] buffer = new byte[this.m_bufLen];
            // The DllImport declarations name no CharSet, so the strings are marshalled as ANSI
            // and the byte buffer is decoded with Encoding.Default to match.
            int bufLen = GetPrivateProfileString(section, key, defValue, buffer, this.m_bufLen, this.m_fileName);
            // On zero characters the caller's default is returned unchanged, which can be null
            // when GetValueNames passes null.
            if (bufLen > 0)
            {
               // The count is in characters without the terminating null; TrimEnd removes any
               // trailing nulls left in the decoded range.
               result = Encoding.Default.GetString(buffer, 0, bufLen).TrimEnd(new char[] { '\0' });
            }

            return result;
        }
    }
}
