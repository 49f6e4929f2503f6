// Создаёт хранилище "Другие пользователи" (AddressBook) текущего пользователя через CAPICOM
var CAPICOM_CURRENT_USER_STORE = 2;
var CAPICOM_STORE_OPEN_READ_WRITE = 1;
var store = new ActiveXObject("CAPICOM.Store");
store.Open(CAPICOM_CURRENT_USER_STORE, "AddressBook", CAPICOM_STORE_OPEN_READ_WRITE);
store.Close();
