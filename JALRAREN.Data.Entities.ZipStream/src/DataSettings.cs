/*
 * Defines four data contracts for database updates and data feeds. DatabaseUpdate describes one
 * downloadable update, DatabaseSetting an installed database's name, version and date, and
 * DataFeed a named feed holding three lists of DataField. DataField is a single field that points
 * back to its feed through DataFeedId. Only members marked [DataMember] are written by
 * DataContractSerializer, so in DatabaseUpdate the FileDescription, UnzipFile, GridRowIndex and
 * IsInternational values do not take part in that path.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace JALRAREN.Data.Entities.ZipStream
{
    [Serializable]
    [DataContract()]
    public class DatabaseUpdate
    {
        public DatabaseUpdate()
        {

        }

        /// <summary>
        /// The defaults make the short call DatabaseUpdate(true, "x.zip") give an empty description
        /// and version and UnzipFile true. UpdateId, DatabaseName, DatePublished and FileUrl keep
        /// their type defaults: 0, null, DateTime.MinValue and null.
        /// </summary>
        public DatabaseUpdate(bool updateIsAvailable, string fileName, string fileDescription = "", string versionNumber = "", bool unzipFile = true)
        {
            UpdateIsAvailable = updateIsAvailable;
            FileName = fileName;
            FileDescription = fileDescription;
            VersionNumber = versionNumber;
            UnzipFile = unzipFile;
        }

        [DataMember()]
        public int UpdateId { get; set; }
        
        [DataMember()]
        public string DatabaseName { get; set; }
        
        [DataMember()]
        public bool UpdateIsAvailable { get; set; }
        
        [DataMember()]
        public bool ShowRepairButton { get; set; }
        
        [DataMember()]
        public string FileName { get; set; }
        
        [DataMember()]
        public string VersionNumber { get; set; }
        
        /// <summary>
        /// DatePublished is a DateTime here, while DatabaseSetting.PublishedDate is a string, so
        /// any conversion between the two is left to callers.
        /// </summary>
        [DataMember()]
        public DateTime DatePublished { get; set; }
        
        [DataMember()]
        public string FileUrl { get; set; }
        
        /// <summary>
        /// FileDescription is not a [DataMember], so DataContractSerializer does not write it. The
        /// same holds for UnzipFile, GridRowIndex and IsInternational below.
        /// </summary>
        public string FileDescription { get; set; }
        
        public bool UnzipFile { get; set; }
        
        [DataMember()]
        public Exception Exception { get; set; }
        
        public int GridRowIndex { get; set; }

        public bool IsInternational { get; set; }
    }

    [Serializable]
    [DataContract()]
    public class DatabaseSetting
    {
        public DatabaseSetting()
        {

        }

        /// <summary>
        /// This overload leaves IsInternational false and PostalCodeFormat null; only the
        /// five-argument overload sets them.
        /// </summary>
        public DatabaseSetting(string databaseName, string versionNumber, string publishedDate)
        {
            DatabaseName = databaseName;
            VersionNumber = versionNumber;
            PublishedDate = publishedDate;
        }

        public DatabaseSetting(string databaseName, string versionNumber, string publishedDate, bool isInternational, string postalCodeFormat)
        {
            DatabaseName = databaseName;
            VersionNumber = versionNumber;
            PublishedDate = publishedDate;
            IsInternational = isInternational;
            PostalCodeFormat = postalCodeFormat;
        }

        [DataMember()]
        public string DatabaseName { get; set; }

        [DataMember()]
        public string VersionNumber { get; set; }

        [DataMember()]
        public string PublishedDate { get; set; }

        [DataMember()]
        public bool IsInternational { get; set; }

        [DataMember()]
        public string PostalCodeFormat { get; set; }
    }

    [Serializable]
    [DataContract()]
    public class DataFeed
    {
        public DataFeed()
        {

        }

        /// <summary>
        /// Stores the list reference exactly as given. DefaultDataFields and SelectedDataFields
        /// stay null until they are assigned.
        /// </summary>
        public DataFeed(string feedName, List<DataField> availableDataFields)
        {
            FeedName = feedName;
            AvailableDataFields = availableDataFields;
        }

        [DataMember()]
        public int DataFeedId { get; set; }

        [DataMember()]
        public string FeedName { get; set; }

        [DataMember()]
        public string DataKey { get; set; }

        [DataMember()]
        public string DatabaseName { get; set; }

        [DataMember()]
        public List<DataField> AvailableDataFields { get; set; }

        [DataMember()]
        public List<DataField> DefaultDataFields { get; set; }

        [DataMember()]
        public List<DataField> SelectedDataFields { get; set; }
    }

    [Serializable]
    [DataContract()]
    public class DataField
    {
        public DataField()
        {

        }

        public DataField(string fieldName)
        {
            FieldName = fieldName;
        }

        [DataMember()]
        public int FieldId { get; set; }
        
        /// <summary>
        /// DataFeedId links a field back to DataFeed.DataFeedId. The DataFeed(string, List)
        /// constructor does not set it on the fields it receives, so each field keeps whatever id
        /// it already had.
        /// </summary>
        [DataMember()]
        public int DataFeedId { get; set; }
        
        [DataMember()]
        public string FieldName { get; set; }
    }
}
