-- Sample data of the class and faculty editor (004/007 LanreZa), for runs and tests: a few skills
-- (ids 0..5, as the client numbers them), two faculty groups, three faculties (one retired) and a
-- class tree Guerrier > Chevalier > Paladin beside the root Mage. Replaces what these tables hold.
-- The group 'Mêlée' is stored as typed, not yet in the shard's text form that the code writes
-- (Facultés > update groups rewrites it as 'MÃªlÃ©e').
TRUNCATE TABLE Skill;
TRUNCATE TABLE facultes_grp;
TRUNCATE TABLE facultes;
TRUNCATE TABLE classes;
TRUNCATE TABLE skillclass;
TRUNCATE TABLE facclass;
INSERT INTO Skill (id, `key`, title, defname) VALUES
  (0, 'Alchemy', 'Alchimiste', 'skill_alchemy'), (1, 'Anatomy', 'Anatomiste', 'skill_anatomy'),
  (2, 'AnimalLore', 'Naturaliste', 'skill_animallore'), (3, 'ItemID', 'Marchand', 'skill_itemid'),
  (4, 'ArmsLore', 'Armurier', 'skill_armslore'), (5, 'Parrying', 'Duelliste', 'skill_parrying');
INSERT INTO facultes_grp (groupid, groupname) VALUES (1, 'Mêlée'), (2, 'Magie');
INSERT INTO facultes (id, name, advrate, `value`, groupid, maxlvl, maxscripted, `desc`, enabled) VALUES
  (10, 'Coup puissant', 1.5, 100, 1, 3, 2, 'Frappe plus fort', 1),
  (20, 'Boule de feu', 2, 250, 2, 5, 5, 'Lance une boule de feu', 1),
  (30, 'Ancienne parade', 1, 50, 1, 2, 2, 'Retiree', 0);
INSERT INTO classes (classuid, name, parentuid, `desc`, ArmorLvl, countParent) VALUES
  (1, 'Guerrier', 0, 'Combattant', 2, 0), (2, 'Mage', 0, 'Lanceur de sorts', 0, 0),
  (3, 'Chevalier', 1, 'Guerrier a cheval', 3, 1), (4, 'Paladin', 3, 'Chevalier saint', 3, 2);
INSERT INTO skillclass (classuid, skilluid, value) VALUES
  (1, 4, 300), (1, 5, 500), (2, 0, 400), (3, 5, 600), (4, 1, 150);
INSERT INTO facclass (facid, classid, lvl) VALUES (10, 1, 1), (10, 3, 2), (20, 3, 1), (20, 2, 3);
