-- Sample ZalvaRa.db: the tables and columns the add-in and FeedManager read, with a few rows.
-- The ZIP codes, cities, counties and coordinates match stubs/places.csv, the demo keys the code
-- allows are present, and the figures are illustrative sample values, not published data.
-- Like the tables FeedManager.UpdateDatabase builds, every data column is TEXT COLLATE NOCASE
-- with the lookup key first. Re-running the file replaces every table.
-- Statements end with a semicolon at the end of a line and no other semicolon appears.
DROP TABLE IF EXISTS Settings;
CREATE TABLE Settings (DatabaseName TEXT COLLATE NOCASE, VersionNumber TEXT COLLATE NOCASE, PublishedDate TEXT COLLATE NOCASE, IsInternational INTEGER DEFAULT 0, PostalCodeFormat TEXT COLLATE NOCASE);
INSERT INTO Settings VALUES
('Premium', '2024.1', '2024-01-15', 0, '5'),
('Canadian', '2024.1', '2024-01-15', 0, 'A9A 9A9');

DROP TABLE IF EXISTS JALRARENZipCodePremium;
CREATE TABLE JALRARENZipCodePremium (ZipCode TEXT COLLATE NOCASE, City TEXT COLLATE NOCASE, CityAliasName TEXT COLLATE NOCASE, State TEXT COLLATE NOCASE, StateFullName TEXT COLLATE NOCASE, CountyName TEXT COLLATE NOCASE, CountyFIPS TEXT COLLATE NOCASE, StateFIPS TEXT COLLATE NOCASE, AreaCode TEXT COLLATE NOCASE, TimeZone TEXT COLLATE NOCASE, Region TEXT COLLATE NOCASE, Latitude TEXT COLLATE NOCASE, Longitude TEXT COLLATE NOCASE, Population TEXT COLLATE NOCASE, PopulationEstimate TEXT COLLATE NOCASE, HouseholdsPerZipCode TEXT COLLATE NOCASE, MedianAge TEXT COLLATE NOCASE, IncomePerHousehold TEXT COLLATE NOCASE, Elevation TEXT COLLATE NOCASE);
INSERT INTO JALRARENZipCodePremium VALUES
('90210', 'Beverly Hills', 'Beverly Hills', 'CA', 'California', 'Los Angeles', '037', '06', '310', 'Pacific', 'West', '34.0901', '-118.4065', '21741', '19627', '9253', '46.1', '154740', '268'),
('90272', 'Pacific Palisades', 'Pacific Palisades', 'CA', 'California', 'Los Angeles', '037', '06', '310', 'Pacific', 'West', '34.0480', '-118.5265', '22986', '22546', '9508', '46.5', '191920', '113'),
('90012', 'Los Angeles', 'Los Angeles', 'CA', 'California', 'Los Angeles', '037', '06', '213', 'Pacific', 'West', '34.0614', '-118.2385', '36630', '37145', '11917', '37.4', '39826', '91'),
('94102', 'San Francisco', 'San Francisco', 'CA', 'California', 'San Francisco', '075', '06', '415', 'Pacific', 'West', '37.7793', '-122.4193', '31176', '30487', '18269', '37.0', '48549', '46'),
('78746', 'Austin', 'Austin', 'TX', 'Texas', 'Travis', '453', '48', '512', 'Central', 'South', '30.2957', '-97.8156', '29722', '30995', '11270', '41.2', '167857', '229'),
('78746', 'Austin', 'West Lake Hills', 'TX', 'Texas', 'Travis', '453', '48', '512', 'Central', 'South', '30.2957', '-97.8156', '29722', '30995', '11270', '41.2', '167857', '229'),
('78704', 'Austin', 'Austin', 'TX', 'Texas', 'Travis', '453', '48', '512', 'Central', 'South', '30.2428', '-97.7658', '47194', '49273', '23903', '33.1', '76125', '165'),
('75201', 'Dallas', 'Dallas', 'TX', 'Texas', 'Dallas', '113', '48', '214', 'Central', 'South', '32.7877', '-96.7994', '14485', '15002', '9562', '32.0', '106143', '132'),
('77002', 'Houston', 'Houston', 'TX', 'Texas', 'Harris', '201', '48', '713', 'Central', 'South', '29.7589', '-95.3677', '17231', '17874', '2964', '38.3', '87226', '15'),
('06830', 'Greenwich', 'Greenwich', 'CT', 'Connecticut', 'Fairfield', '001', '09', '203', 'Eastern', 'Northeast', '41.0262', '-73.6282', '25052', '25530', '9330', '43.2', '164208', '23'),
('06901', 'Stamford', 'Stamford', 'CT', 'Connecticut', 'Fairfield', '001', '09', '203', 'Eastern', 'Northeast', '41.0534', '-73.5387', '8032', '8457', '5040', '34.6', '91233', '16'),
('10001', 'New York', 'New York', 'NY', 'New York', 'New York', '061', '36', '212', 'Eastern', 'Northeast', '40.7506', '-73.9971', '27613', '26966', '14513', '36.4', '101409', '12'),
('14860', 'Lodi', 'Lodi', 'NY', 'New York', 'Seneca', '099', '36', '607', 'Eastern', 'Northeast', '42.6114', '-76.8226', '1301', '1278', '520', '42.1', '56875', '275'),
('12420', 'Cragsmoor', 'Cragsmoor', 'NY', 'New York', 'Ulster', '111', '36', '845', 'Eastern', 'Northeast', '41.6759', '-74.3852', '398', '385', '176', '51.6', '70139', '396'),
('00501', 'Holtsville', 'Holtsville', 'NY', 'New York', 'Suffolk', '103', '36', '631', 'Eastern', 'Northeast', '40.8154', '-73.0451', '0', '0', '0', '0', '0', '36'),
('07869', 'Randolph', 'Randolph', 'NJ', 'New Jersey', 'Morris', '027', '34', '973', 'Eastern', 'Northeast', '40.8423', '-74.5823', '25734', '25898', '8851', '42.8', '159617', '221'),
('07801', 'Dover', 'Dover', 'NJ', 'New Jersey', 'Morris', '027', '34', '973', 'Eastern', 'Northeast', '40.9165', '-74.5626', '27083', '27399', '8864', '36.2', '81544', '175'),
('02134', 'Allston', 'Allston', 'MA', 'Massachusetts', 'Suffolk', '025', '25', '617', 'Eastern', 'Northeast', '42.3539', '-71.1337', '24026', '23782', '8960', '25.6', '57114', '6'),
('02108', 'Boston', 'Boston', 'MA', 'Massachusetts', 'Suffolk', '025', '25', '617', 'Eastern', 'Northeast', '42.3576', '-71.0636', '4089', '3976', '2352', '35.8', '137656', '19'),
('60601', 'Chicago', 'Chicago', 'IL', 'Illinois', 'Cook', '031', '17', '312', 'Central', 'Midwest', '41.8858', '-87.6181', '15083', '15850', '10154', '33.0', '114313', '181'),
('80202', 'Denver', 'Denver', 'CO', 'Colorado', 'Denver', '031', '08', '303', 'Mountain', 'West', '39.7528', '-104.9990', '15090', '15833', '9863', '33.4', '91807', '1609'),
('98101', 'Seattle', 'Seattle', 'WA', 'Washington', 'King', '033', '53', '206', 'Pacific', 'West', '47.6114', '-122.3305', '14495', '15327', '10278', '36.7', '78460', '53'),
('33131', 'Miami', 'Miami', 'FL', 'Florida', 'Miami-Dade', '086', '12', '305', 'Eastern', 'South', '25.7663', '-80.1917', '20983', '21806', '12865', '36.8', '92548', '2'),
('30303', 'Atlanta', 'Atlanta', 'GA', 'Georgia', 'Fulton', '121', '13', '404', 'Eastern', 'South', '33.7525', '-84.3915', '6152', '6437', '2041', '24.5', '24583', '313'),
('85004', 'Phoenix', 'Phoenix', 'AZ', 'Arizona', 'Maricopa', '013', '04', '602', 'Mountain', 'West', '33.4515', '-112.0685', '8206', '8632', '4111', '34.2', '35768', '330');

-- The basic table holds the same ZIP codes without the premium figures.
DROP TABLE IF EXISTS JALRARENZipCode;
CREATE TABLE JALRARENZipCode (ZipCode TEXT COLLATE NOCASE, City TEXT COLLATE NOCASE, CityAliasName TEXT COLLATE NOCASE, State TEXT COLLATE NOCASE, StateFullName TEXT COLLATE NOCASE, CountyName TEXT COLLATE NOCASE, CountyFIPS TEXT COLLATE NOCASE, StateFIPS TEXT COLLATE NOCASE, AreaCode TEXT COLLATE NOCASE, TimeZone TEXT COLLATE NOCASE, Region TEXT COLLATE NOCASE, Latitude TEXT COLLATE NOCASE, Longitude TEXT COLLATE NOCASE);
INSERT INTO JALRARENZipCode SELECT ZipCode, City, CityAliasName, State, StateFullName, CountyName, CountyFIPS, StateFIPS, AreaCode, TimeZone, Region, Latitude, Longitude FROM JALRARENZipCodePremium;

-- The Canadian demo (removed by FeedManager.RemoveCanadianDemo with its 'Canadian' setting).
DROP TABLE IF EXISTS JALRARENCanada;
CREATE TABLE JALRARENCanada (ZipCode TEXT COLLATE NOCASE, City TEXT COLLATE NOCASE, CityAliasName TEXT COLLATE NOCASE, State TEXT COLLATE NOCASE, StateFullName TEXT COLLATE NOCASE, CountyName TEXT COLLATE NOCASE, CountyFIPS TEXT COLLATE NOCASE, StateFIPS TEXT COLLATE NOCASE, AreaCode TEXT COLLATE NOCASE, TimeZone TEXT COLLATE NOCASE, Region TEXT COLLATE NOCASE, Latitude TEXT COLLATE NOCASE, Longitude TEXT COLLATE NOCASE);
INSERT INTO JALRARENCanada VALUES
('M5V 3L9', 'Toronto', 'Toronto', 'ON', 'Ontario', 'Toronto', '', '35', '416', 'Eastern', 'Canada', '43.6426', '-79.3871'),
('V6B 4Y8', 'Vancouver', 'Vancouver', 'BC', 'British Columbia', 'Greater Vancouver', '', '59', '604', 'Pacific', 'Canada', '49.2781', '-123.1088'),
('H3B 4W8', 'Montreal', 'Montreal', 'QC', 'Quebec', 'Montreal', '', '24', '514', 'Eastern', 'Canada', '45.5017', '-73.5673');

DROP TABLE IF EXISTS JALRARENAreaCode;
CREATE TABLE JALRARENAreaCode (AreaCode TEXT COLLATE NOCASE, State TEXT COLLATE NOCASE, StateFullName TEXT COLLATE NOCASE, MajorCity TEXT COLLATE NOCASE, TimeZone TEXT COLLATE NOCASE, Latitude TEXT COLLATE NOCASE, Longitude TEXT COLLATE NOCASE);
INSERT INTO JALRARENAreaCode VALUES
('203', 'CT', 'Connecticut', 'Bridgeport', 'Eastern', '41.2', '-73.2'),
('310', 'CA', 'California', 'Santa Monica', 'Pacific', '33.9', '-118.4'),
('512', 'TX', 'Texas', 'Austin', 'Central', '30.3', '-97.7'),
('212', 'NY', 'New York', 'New York', 'Eastern', '40.8', '-74.0'),
('213', 'CA', 'California', 'Los Angeles', 'Pacific', '34.1', '-118.2'),
('617', 'MA', 'Massachusetts', 'Boston', 'Eastern', '42.3', '-71.1'),
('973', 'NJ', 'New Jersey', 'Newark', 'Eastern', '40.8', '-74.4');

DROP TABLE IF EXISTS JALRARENState;
CREATE TABLE JALRARENState (State TEXT COLLATE NOCASE, StateFullName TEXT COLLATE NOCASE, StateFIPS TEXT COLLATE NOCASE, Capital TEXT COLLATE NOCASE, Region TEXT COLLATE NOCASE, Population TEXT COLLATE NOCASE, LandAreaSqMi TEXT COLLATE NOCASE, Latitude TEXT COLLATE NOCASE, Longitude TEXT COLLATE NOCASE);
INSERT INTO JALRARENState VALUES
('NJ', 'New Jersey', '34', 'Trenton', 'Northeast', '9288994', '7354', '40.0583', '-74.4057'),
('MA', 'Massachusetts', '25', 'Boston', 'Northeast', '7029917', '7800', '42.4072', '-71.3824'),
('CA', 'California', '06', 'Sacramento', 'West', '39538223', '155779', '36.7783', '-119.4179'),
('TX', 'Texas', '48', 'Austin', 'South', '29145505', '261232', '31.9686', '-99.9018'),
('CT', 'Connecticut', '09', 'Hartford', 'Northeast', '3605944', '4842', '41.6032', '-73.0877'),
('NY', 'New York', '36', 'Albany', 'Northeast', '20201249', '47126', '43.2994', '-74.2179');

DROP TABLE IF EXISTS JALRARENCounty;
CREATE TABLE JALRARENCounty (CountyID TEXT COLLATE NOCASE, County TEXT COLLATE NOCASE, State TEXT COLLATE NOCASE, StateFullName TEXT COLLATE NOCASE, CountyFIPS TEXT COLLATE NOCASE, CountySeat TEXT COLLATE NOCASE, Population TEXT COLLATE NOCASE, LandAreaSqMi TEXT COLLATE NOCASE, Latitude TEXT COLLATE NOCASE, Longitude TEXT COLLATE NOCASE);
INSERT INTO JALRARENCounty VALUES
('Travis|TX', 'Travis', 'TX', 'Texas', '48453', 'Austin', '1290188', '990', '30.3340', '-97.7820'),
('Los Angeles|CA', 'Los Angeles', 'CA', 'California', '06037', 'Los Angeles', '10014009', '4058', '34.3080', '-118.2280'),
('Fairfield|CT', 'Fairfield', 'CT', 'Connecticut', '09001', 'Bridgeport', '957419', '625', '41.2260', '-73.3710'),
('Morris|NJ', 'Morris', 'NJ', 'New Jersey', '34027', 'Morristown', '509285', '461', '40.8620', '-74.5450'),
('Suffolk|MA', 'Suffolk', 'MA', 'Massachusetts', '25025', 'Boston', '797936', '58', '42.3380', '-71.0180');

DROP TABLE IF EXISTS JALRARENCity;
CREATE TABLE JALRARENCity (CityID TEXT COLLATE NOCASE, City TEXT COLLATE NOCASE, State TEXT COLLATE NOCASE, County TEXT COLLATE NOCASE, Population TEXT COLLATE NOCASE, Households TEXT COLLATE NOCASE, Elevation TEXT COLLATE NOCASE, Latitude TEXT COLLATE NOCASE, Longitude TEXT COLLATE NOCASE);
INSERT INTO JALRARENCity VALUES
('Greenwich|CT', 'Greenwich', 'CT', 'Fairfield', '63518', '23442', '23', '41.0262', '-73.6282'),
('Beverly Hills|CA', 'Beverly Hills', 'CA', 'Los Angeles', '32701', '14869', '256', '34.0736', '-118.4004'),
('Fairfield|CT', 'Fairfield', 'CT', 'Fairfield', '61512', '21209', '20', '41.1408', '-73.2613'),
('Pacific Grove|CA', 'Pacific Grove', 'CA', 'Monterey', '15090', '7089', '19', '36.6177', '-121.9166'),
('Austin|TX', 'Austin', 'TX', 'Travis', '961855', '405466', '149', '30.2672', '-97.7431');

-- Census 2000 (JALRARENCensus and JALRARENCensus2), 2010 and 2020, keyed by ZIP code.
DROP TABLE IF EXISTS JALRARENCensus;
CREATE TABLE JALRARENCensus (ZipCode TEXT COLLATE NOCASE, Population TEXT COLLATE NOCASE, Households TEXT COLLATE NOCASE, HousingUnits TEXT COLLATE NOCASE, MedianAge TEXT COLLATE NOCASE, MedianHouseholdIncome TEXT COLLATE NOCASE);
INSERT INTO JALRARENCensus VALUES
('90210', '20700', '8903', '9848', '45.0', '102602'),
('90272', '23940', '9859', '10415', '43.6', '118171'),
('78746', '24716', '9657', '10398', '38.7', '99446'),
('06830', '23766', '9034', '9597', '41.9', '126745'),
('78704', '42117', '20585', '21872', '31.4', '35906');

DROP TABLE IF EXISTS JALRARENCensus2;
CREATE TABLE JALRARENCensus2 (ZipCode TEXT COLLATE NOCASE, PopulationWhite TEXT COLLATE NOCASE, PopulationBlack TEXT COLLATE NOCASE, PopulationAsian TEXT COLLATE NOCASE, PopulationHispanic TEXT COLLATE NOCASE);
INSERT INTO JALRARENCensus2 VALUES
('90210', '18462', '229', '1474', '949'),
('90272', '21675', '146', '1157', '920'),
('78746', '22829', '148', '1122', '1273'),
('06830', '20954', '305', '1393', '1482'),
('78704', '32147', '1541', '898', '14310');

DROP TABLE IF EXISTS JALRARENCensus2010;
CREATE TABLE JALRARENCensus2010 (ZipCode TEXT COLLATE NOCASE, Population TEXT COLLATE NOCASE, Households TEXT COLLATE NOCASE, HousingUnits TEXT COLLATE NOCASE, MedianAge TEXT COLLATE NOCASE, LandAreaSqMi TEXT COLLATE NOCASE);
INSERT INTO JALRARENCensus2010 VALUES
('90210', '21741', '9253', '10303', '46.1', '10.3'),
('90272', '22986', '9508', '10200', '46.5', '22.9'),
('78746', '26928', '10604', '11389', '40.6', '30.1'),
('06830', '25052', '9330', '10187', '43.2', '18.1'),
('78704', '42117', '21933', '24008', '31.6', '11.6');

DROP TABLE IF EXISTS JALRARENCensus2020;
CREATE TABLE JALRARENCensus2020 (ZipCode TEXT COLLATE NOCASE, Population TEXT COLLATE NOCASE, Households TEXT COLLATE NOCASE, HousingUnits TEXT COLLATE NOCASE, LandAreaSqMi TEXT COLLATE NOCASE);
INSERT INTO JALRARENCensus2020 VALUES
('90210', '19627', '8796', '10159', '10.3'),
('90272', '22546', '9417', '10337', '22.9'),
('78746', '30995', '12028', '12830', '30.1'),
('06830', '25530', '9528', '10509', '18.1'),
('78704', '49273', '25514', '28208', '11.6');

DROP TABLE IF EXISTS CDXCBSA;
CREATE TABLE CDXCBSA (Number TEXT COLLATE NOCASE, Name TEXT COLLATE NOCASE, Type TEXT COLLATE NOCASE, State TEXT COLLATE NOCASE, Population TEXT COLLATE NOCASE);
INSERT INTO CDXCBSA VALUES
('14860', 'Bridgeport-Stamford-Norwalk, CT', 'Metro', 'CT', '916829'),
('12420', 'Austin-Round Rock, TX', 'Metro', 'TX', '1716289'),
('31100', 'Los Angeles-Long Beach-Santa Ana, CA', 'Metro', 'CA', '12828837');

DROP TABLE IF EXISTS CDXACSCBSA;
CREATE TABLE CDXACSCBSA (ID TEXT COLLATE NOCASE, Name TEXT COLLATE NOCASE, Population TEXT COLLATE NOCASE, MedianAge TEXT COLLATE NOCASE, MedianHouseholdIncome TEXT COLLATE NOCASE, Households TEXT COLLATE NOCASE);
INSERT INTO CDXACSCBSA VALUES
('14860', 'Bridgeport-Stamford-Norwalk, CT', '943823', '40.9', '97539', '348568'),
('12420', 'Austin-Round Rock-Georgetown, TX', '2283371', '34.8', '85398', '873216'),
('31080', 'Los Angeles-Long Beach-Anaheim, CA', '13200998', '37.0', '81652', '4492052');

DROP TABLE IF EXISTS CDXACSCounty;
CREATE TABLE CDXACSCounty (ID TEXT COLLATE NOCASE, County TEXT COLLATE NOCASE, State TEXT COLLATE NOCASE, Population TEXT COLLATE NOCASE, MedianAge TEXT COLLATE NOCASE, MedianHouseholdIncome TEXT COLLATE NOCASE);
INSERT INTO CDXACSCounty VALUES
('Travis|TX', 'Travis', 'TX', '1290188', '34.2', '92731'),
('Los Angeles|CA', 'Los Angeles', 'CA', '10014009', '37.2', '76367'),
('Fairfield|CT', 'Fairfield', 'CT', '957419', '40.8', '101194'),
('Morris|NJ', 'Morris', 'NJ', '509285', '43.5', '130808'),
('Suffolk|MA', 'Suffolk', 'MA', '797936', '33.6', '84999');

DROP TABLE IF EXISTS CDXACSPlace;
CREATE TABLE CDXACSPlace (ID TEXT COLLATE NOCASE, Name TEXT COLLATE NOCASE, State TEXT COLLATE NOCASE, Population TEXT COLLATE NOCASE, MedianAge TEXT COLLATE NOCASE, MedianHouseholdIncome TEXT COLLATE NOCASE);
INSERT INTO CDXACSPlace VALUES
('Bridgeport|CT', 'Bridgeport', 'CT', '148654', '35.0', '54440'),
('Beverly Hills|CA', 'Beverly Hills', 'CA', '32701', '45.9', '115997'),
('Austin|TX', 'Austin', 'TX', '961855', '33.9', '78965');

DROP TABLE IF EXISTS CDXACSState;
CREATE TABLE CDXACSState (State TEXT COLLATE NOCASE, StateFullName TEXT COLLATE NOCASE, Population TEXT COLLATE NOCASE, MedianAge TEXT COLLATE NOCASE, MedianHouseholdIncome TEXT COLLATE NOCASE);
INSERT INTO CDXACSState VALUES
('NJ', 'New Jersey', '9288994', '40.1', '89703'),
('MA', 'Massachusetts', '7029917', '39.6', '89026'),
('CA', 'California', '39538223', '37.3', '84097'),
('TX', 'Texas', '29145505', '35.1', '67321'),
('CT', 'Connecticut', '3605944', '41.1', '83771');

DROP TABLE IF EXISTS CDXACSZCTA;
CREATE TABLE CDXACSZCTA (ZCTA TEXT COLLATE NOCASE, Population TEXT COLLATE NOCASE, MedianAge TEXT COLLATE NOCASE, MedianHouseholdIncome TEXT COLLATE NOCASE);
INSERT INTO CDXACSZCTA VALUES
('90210', '19627', '48.1', '154740'),
('90272', '22546', '47.9', '191920'),
('78746', '30995', '41.5', '167857'),
('06830', '25530', '42.8', '164208');

DROP TABLE IF EXISTS JALRARENTract;
CREATE TABLE JALRARENTract (ID TEXT COLLATE NOCASE, State TEXT COLLATE NOCASE, County TEXT COLLATE NOCASE, Population TEXT COLLATE NOCASE, Households TEXT COLLATE NOCASE, MedianHouseholdIncome TEXT COLLATE NOCASE, LandAreaSqMi TEXT COLLATE NOCASE);
INSERT INTO JALRARENTract VALUES
('34027045701', 'NJ', 'Morris', '5412', '1990', '139583', '3.1'),
('06037700801', 'CA', 'Los Angeles', '3897', '1702', '121406', '0.6'),
('36061002100', 'NY', 'New York', '2731', '1534', '98250', '0.1');
